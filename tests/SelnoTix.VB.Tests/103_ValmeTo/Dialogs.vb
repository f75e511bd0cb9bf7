Imports System.Reflection
Imports System.Windows.Forms

Namespace SuitePrograms
    ' Answers the modal dialogs and message boxes that a program's own code opens on the test's
    ' thread: a Windows Forms timer, which ticks inside their message loops, hands each new form to
    ' the answer (which fills it in and closes it, or leaves it to the default: the Yes or OK button)
    ' and keeps its caption and message.
    Public Class Dialogs
        Implements IDisposable

        Public ReadOnly Seen As New List(Of String)
        Private ReadOnly m_Timer As New Timer With {.Interval = 150}
        Private ReadOnly m_Known As New HashSet(Of Form)

        Public Sub New(Optional ByVal answer As Func(Of Form, Boolean) = Nothing)
            For Each known As Form In Application.OpenForms
                m_Known.Add(known)
            Next
            AddHandler m_Timer.Tick, Sub()
                                         For Each dialog In Application.OpenForms.Cast(Of Form)().ToList()
                                             If m_Known.Contains(dialog) OrElse Not dialog.Visible OrElse Not dialog.Modal Then Continue For
                                             m_Known.Add(dialog)
                                             Seen.Add(dialog.Text & ": " & Message(dialog))
                                             If answer Is Nothing OrElse Not answer(dialog) Then Press(dialog, "Yes", "OK")
                                         Next
                                     End Sub
            m_Timer.Start()
        End Sub

        ' The text of a message box, or the texts of a form's labels.
        Private Shared Function Message(ByVal dialog As Form) As String
            Dim field = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If field IsNot Nothing Then Return CStr(field.GetValue(dialog))
            Return String.Join(" ", Find(Of Label)(dialog).Select(Function(l) l.Text))
        End Function

        Public Shared Function Find(Of T As Control)(ByVal parent As Control) As List(Of T)
            Dim found As New List(Of T)
            For Each child As Control In parent.Controls
                If TypeOf child Is T Then found.Add(CType(child, T))
                found.AddRange(Find(Of T)(child))
            Next
            Return found
        End Function

        ' Clicks the first button with one of the texts (any case, without its "&"), or closes the form.
        Public Shared Sub Press(ByVal dialog As Form, ByVal ParamArray texts As String())
            Dim button = Find(Of Button)(dialog).FirstOrDefault(Function(b) texts.Contains(b.Text.Replace("&", ""), StringComparer.OrdinalIgnoreCase))
            If button Is Nothing Then dialog.Close() Else button.PerformClick()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Timer.Stop()
            m_Timer.Dispose()
        End Sub
    End Class
End Namespace
