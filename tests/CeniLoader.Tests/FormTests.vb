Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs in a folder of its own, where the program reads and writes .\Data.txt.
Public MustInherit Class InFolder
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the constructor body, so the random temp folder already exists
    ''' when it becomes the current directory.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Captured before the constructor moves away, so Dispose can restore it before deleting the
    ''' folder, since Windows will not delete a folder that is still a process's current directory.
    ''' </summary>
    Private ReadOnly before As String = Environment.CurrentDirectory

    Public Sub New()
        Environment.CurrentDirectory = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = before
        Directory.Delete(folder, True)
    End Sub

    ' Calls one of a form's event handlers, as the window would when the event comes.
    Friend Shared Sub Raise(form As Form, handler As String, e As EventArgs, Optional sender As Object = Nothing)
        ' Handlers are private, so they are found by name through reflection; a wrong name makes
        ' GetMethod return Nothing and the call fails, and an exception thrown inside the handler
        ' arrives wrapped in a TargetInvocationException.
        form.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {sender, e})
    End Sub
End Class

Public Class FormTests
    Inherits InFolder

    <Fact>
    Public Sub LoadReadsTheSettingsFromDataTxt()
        ' Fields are separated by |; the asserts show the second field going to txtEntry3, the
        ' third and fourth to data_source and database, and the fifth to txtEntry1.
        File.WriteAllText(".\Data.txt", "first|tbl|localhost|ui_results_db|AB1")
        Dim f As New Form1()
        Raise(f, "Form1_Load", EventArgs.Empty)
        Assert.Equal("AB1", f.txtEntry1.Text)
        Assert.Equal("tbl", f.txtEntry3.Text)
        Assert.Equal("localhost", Form1.data_source)
        Assert.Equal("ui_results_db", Form1.database)
    End Sub

    <Fact>
    Public Sub LoadWithoutDataTxtShowsTheHint()
        Dim f As New Form1()
        Raise(f, "Form1_Load", EventArgs.Empty)
        Assert.StartsWith("create .\Data.txt", f.txtEntry1.Text)
    End Sub

    <Fact>
    Public Sub SettingsMenuOpensAWindowThatChangesTheSettings()
        ' These settings are set through Form1 itself rather than an instance, so they carry over
        ' between tests; the disabled test parallelization keeps tests from racing on them and on
        ' the current directory.
        Form1.data_source = "old.host"
        Form1.database = "old_db"
        Raise(New Form1(), "SettingsToolStripMenuItem_Click", EventArgs.Empty)
        ' Single fails if the click opened no Settings window or more than one, and Using disposes
        ' the window even when an assert fails.
        Using window As Settings = Application.OpenForms.OfType(Of Settings)().Single()
            Assert.Equal("old.host", window.txtDataSource.Text)
            window.txtDataSource.Text = "localhost"
            window.txtDatabase.Text = "ui_results_db"
            window.btnSave.PerformClick()
        End Using
        Assert.Equal("localhost", Form1.data_source)
        Assert.Equal("ui_results_db", Form1.database)
    End Sub
End Class
