' Stand-in for the Office host's application object (Excel or Word), where no Office is
' installed: only the members the add-in reaches by late binding (Connect.vb).
Imports System.IO
Imports Microsoft.Office.Core

Public Class OfficeApplication
    Public ReadOnly Property Name As String
    Public ReadOnly Property CommandBars As New CommandBars
    ''' <summary>Excel's open workbook; Nothing in Word.</summary>
    Public ReadOnly Property ActiveWorkbook As Workbook
    ''' <summary>Word's open document; Nothing in Excel.</summary>
    Public ReadOnly Property ActiveDocument As Document

    ''' <summary>
    ''' kind is "excel" or "word". Excel opens the workbook file, or with no file a new workbook
    ''' Book1 that was never saved (empty Path). Word opens the document file, which Save writes.
    ''' </summary>
    Public Sub New(ByVal kind As String, ByVal file As String)
        Select Case LCase(kind)
            Case "excel"
                Name = "Microsoft Excel"
                If file = "" Then
                    ActiveWorkbook = New Workbook("", "Book1")
                Else
                    If Not System.IO.File.Exists(file) Then Throw New FileNotFoundException("Workbook not found", file)
                    ActiveWorkbook = New Workbook(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(file)), System.IO.Path.GetFileName(file))
                End If
            Case "word"
                If file = "" Then Throw New ArgumentException("Word needs a document file")
                Name = "Microsoft Word"
                ActiveDocument = New Document(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(file)), System.IO.Path.GetFileName(file))
            Case Else
                Throw New ArgumentException("Host must be excel or word: " & kind)
        End Select
    End Sub

    Public ReadOnly Property Application As OfficeApplication
        Get
            Return Me
        End Get
    End Property
End Class

Public Class Workbook
    ''' <summary>The folder that holds the file, "" while it was never saved.</summary>
    Public ReadOnly Property Path As String
    Public ReadOnly Property Name As String

    Public Sub New(ByVal folder As String, ByVal fileName As String)
        Path = folder
        Name = fileName
    End Sub
End Class

Public Class Document
    Inherits Workbook

    ''' <summary>The document's text as edited in the host's window.</summary>
    Public Property Text As String = ""

    Public Sub New(ByVal folder As String, ByVal fileName As String)
        MyBase.New(folder, fileName)
        If System.IO.File.Exists(FullName) Then Text = System.IO.File.ReadAllText(FullName)
    End Sub

    Public ReadOnly Property FullName As String
        Get
            Return System.IO.Path.Combine(Path, Name)
        End Get
    End Property

    ''' <summary>Writes the text to the document's file.</summary>
    Public Sub Save()
        System.IO.File.WriteAllText(FullName, Text)
    End Sub
End Class
