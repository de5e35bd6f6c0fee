' Keeps one URL setting in the file wsurl.int, resolved against the current working directory: the
' button saves the trimmed text box value and loading the form reads the first line back.
Imports System.IO

Public Class frmsett

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btnset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnset.Click
        Dim fsave As StreamWriter
        ' This constructor overwrites any existing file rather than appending.
        fsave = New StreamWriter("wsurl.int")
        fsave.WriteLine(Trim(txturl.Text))
        fsave.Close()
    End Sub

    Private Sub frmsett_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            txturl.Text = getURL()
        Catch ex As Exception

        End Try

    End Sub

    Public Function getURL() As String
        Dim fread As StreamReader = Nothing
        Dim str As String = ""
        Try
            fread = New StreamReader("wsurl.int")
            str = fread.ReadLine
        Catch ex As Exception

        Finally
            If Not fread Is Nothing Then
                fread.Close()
            End If
        End Try
        ' Returns an empty string if the file cannot be opened, and Nothing if the file is empty.
        Return str
    End Function
End Class
