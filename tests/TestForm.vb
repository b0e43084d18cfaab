Imports System.Reflection

' The program's own window, shown as it is at start; Drop goes through its DragEnter handler
' as a drag onto the window does.
Public Class TestForm
    Inherits frmCSVExcel
    Public ReadOnly Messages As New List(Of String)
    ' Run at each tick while a drop runs; by default it closes the message boxes, noting their text.
    Public OnTick As Action = AddressOf CloseMessages

    Public Sub New()
        Show()
    End Sub

    Public ReadOnly Property Encodings As ComboBox
        Get
            Return Controls("CmbCharCode")
        End Get
    End Property

    Public ReadOnly Property Quoting As CheckBox
        Get
            Return Controls("ChkChar34")
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            Return DirectCast(Controls("StatusStrip1"), StatusStrip).Items("lblMessage").Text
        End Get
    End Property

    ' Returns the rows of the sheet that the Excel stand-in prints, none when no sheet is shown.
    Public Function Drop(ParamArray paths() As String) As String()
        Dim output As New StringWriter
        Dim stdout As TextWriter = Console.Out
        Dim ticker As New Timer With {.Interval = 100}
        AddHandler ticker.Tick, Sub() OnTick()
        Console.SetOut(output)
        ticker.Start()
        Try
            OnDragEnter(New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.All, DragDropEffects.None))
        Finally
            ticker.Dispose()
            Console.SetOut(stdout)
        End Try
        Return SheetRows(output.ToString())
    End Function

    ' Mono prints X11 errors to standard output too: their lines are left out.
    Public Shared Function SheetRows(output As String) As String()
        Return output.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(line) Not line.StartsWith("X11 Error") AndAlso Not line.StartsWith("  ")).ToArray()
    End Function

    Private Sub CloseMessages()
        For Each box As Form In Application.OpenForms.OfType(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Messages.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            box.Close()
        Next
    End Sub
End Class
