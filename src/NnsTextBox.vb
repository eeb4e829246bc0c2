Namespace NnsTextBox

    ''' <summary>The print-range dialog's input box.</summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class

End Namespace
