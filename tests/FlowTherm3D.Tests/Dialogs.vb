Imports System.Reflection

''' <summary>
''' Test helper: answers the program's message boxes, which would otherwise block a test. A
''' Windows Forms timer on the test's thread keeps firing inside the modal loop of MsgBox; each
''' tick closes the open message box with the next queued answer (else its first button) and
''' records its title and text.
''' </summary>
Friend Module Dialogs
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Poll As Timer

    ''' <summary>Clears what was seen and queues the answers for the next message boxes.</summary>
    Public Sub Expect(ParamArray answer() As DialogResult)
        Seen.Clear()
        Answers.Clear()
        For Each a In answer
            Answers.Enqueue(a)
        Next
        If Poll Is Nothing Then
            Poll = New Timer With {.Interval = 50}
            Poll.Start()
        End If
    End Sub

    Private Sub Poll_Tick(sender As Object, e As EventArgs) Handles Poll.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim t = f.GetType()
            Dim text = CStr(t.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
            Seen.Add(f.Text & "|" & text)
            If Answers.Count > 0 Then
                f.DialogResult = Answers.Dequeue()
            Else
                Dim buttons = CType(t.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), MessageBoxButtons)
                f.DialogResult = If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>Lets the forms handle their pending events.</summary>
    Public Sub Pump(Optional times As Integer = 5)
        For i = 1 To times
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>Path of a file that the tests ship in data/.</summary>
    Public Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function
End Module
