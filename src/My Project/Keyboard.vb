' Stand-in for My.Computer.Keyboard.SendKeys: Mono's SendKeys types '\' for '|' and has no
' working way to type '|', so the text goes straight into the focused text box.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Keyboard As New TextKeyboard
    End Class

    Friend Class TextKeyboard
        Inherits Global.Microsoft.VisualBasic.Devices.Keyboard

        ''' <summary>Types the text at the caret of the focused text box of an open form.</summary>
        Public Shadows Sub SendKeys(keys As String)
            For Each form As Form In System.Windows.Forms.Application.OpenForms
                Dim focused As Control = form
                While TypeOf focused Is ContainerControl AndAlso DirectCast(focused, ContainerControl).ActiveControl IsNot Nothing
                    focused = DirectCast(focused, ContainerControl).ActiveControl
                End While
                If focused.Focused AndAlso TypeOf focused Is TextBoxBase Then DirectCast(focused, TextBoxBase).SelectedText = keys
            Next
        End Sub
    End Class
End Namespace
