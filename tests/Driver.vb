Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal windows that a job opens, as a user would: each form takes the next answer
''' queued under its name, and a message box is recorded and closed. A window with no answer is
''' recorded in Unexpected and closed, so that no test hangs.
''' </summary>
Public Class DialogDriver
    Implements IDisposable

    Private ReadOnly Tick As New Timer With {.Interval = 50}
    Private ReadOnly Answers As New Dictionary(Of String, Queue(Of Action(Of Form)))
    Private ReadOnly Handled As New HashSet(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Unexpected As New List(Of String)

    Public Sub New()
        AddHandler Tick.Tick, AddressOf Scan
        Tick.Start()
    End Sub

    Public Sub Answer(formName As String, action As Action(Of Form))
        If Not Answers.ContainsKey(formName) Then Answers(formName) = New Queue(Of Action(Of Form))
        Answers(formName).Enqueue(action)
    End Sub

    ''' <summary>
    ''' Answers the file dialog with a file name, as typed into its name box and confirmed.
    ''' </summary>
    Public Sub AnswerFile(dialog As FileDialog, fileName As String)
        Answer("DialogForm", Sub(f)
                                 Field(Of ComboBox)(dialog, "fileNameComboBox").Text = fileName
                                 Field(Of Button)(dialog, "openSaveButton").PerformClick()
                             End Sub)
    End Sub

    Private Sub Scan(sender As Object, e As EventArgs)
        Dim shown As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
        Handled.IntersectWith(shown)
        For Each f As Form In shown
            If f.Modal AndAlso Handled.Add(f) Then
                Dim key As String = If(f.GetType().Name = "DialogForm", "DialogForm", f.Name)
                If f.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(Field(Of String)(f, "msgbox_text"))
                    f.Close()
                ElseIf Answers.ContainsKey(key) AndAlso Answers(key).Count > 0 Then
                    Answers(key).Dequeue()(f)
                Else
                    Unexpected.Add(key)
                    f.Close()
                End If
                ' An answered form is closed by now; the same form may be shown again.
                If Not f.Visible Then Handled.Remove(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Dispose()
    End Sub

    Public Shared Function Field(Of T)(o As Object, name As String) As T
        Dim owner As Type = o.GetType()
        While owner.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public) Is Nothing
            owner = owner.BaseType
        End While
        Return owner.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Public Shared Sub Click(f As Control, name As String)
        CType(f.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub

    Public Shared Sub SetText(f As Control, name As String, text As String)
        f.Controls.Find(name, True)(0).Text = text
    End Sub

    Public Shared Sub Check(f As Control, name As String)
        Dim c As Control = f.Controls.Find(name, True)(0)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = True Else CType(c, CheckBox).Checked = True
    End Sub
End Class

''' <summary>
''' The one working folder of the test run, made the current directory before either program's
''' Hairetsu module is first read, as Jw_cad starts an external command in its own folder.
''' </summary>
Public Module WorkFolder
    Public ReadOnly Folder As String = MakeFolder()

    Private Function MakeFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "jibanmen-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Directory.SetCurrentDirectory(dir)
        Return dir
    End Function

    Public ReadOnly Samples As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "stubs", "jwcad")

    ''' <summary>
    ''' Lays a jwc_temp.txt in the working folder, from a sample or from the given lines.
    ''' </summary>
    Public Sub LayJwcTemp(ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(Folder, "jwc_temp.txt"), lines)
    End Sub

    Public Function SampleLines(name As String) As String()
        Return File.ReadAllLines(Path.Combine(Samples, name))
    End Function

    Public Function JwcTemp() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "jwc_temp.txt"))
    End Function

    Private ReadOnly FirstPaths As New Dictionary(Of FieldInfo, Object)

    ''' <summary>
    ''' Puts a program's module back as a new process has it: its file paths as they were first
    ''' set, everything else empty.
    ''' </summary>
    Public Sub FreshModule(hairetsu As Type)
        For Each f In hairetsu.GetFields(BindingFlags.Public Or BindingFlags.Static)
            If f.Name.StartsWith("sFilePath") Then
                If Not FirstPaths.ContainsKey(f) Then FirstPaths(f) = f.GetValue(Nothing)
                f.SetValue(Nothing, FirstPaths(f))
            ElseIf f.Name <> "MyCal" Then
                f.SetValue(Nothing, If(f.FieldType.IsValueType, Activator.CreateInstance(f.FieldType), Nothing))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs an action with standard output captured, and returns what it printed.
    ''' </summary>
    Public Function Captured(action As Action) As String
        Dim before As TextWriter = Console.Out
        Dim sw As New StringWriter
        Console.SetOut(sw)
        Try
            action()
        Finally
            Console.SetOut(before)
        End Try
        Return sw.ToString()
    End Function
End Module
