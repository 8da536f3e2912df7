' Stands in for the maker's ComControl assembly (its combo boxes), which can't be had. Both are
' real Windows Forms combo boxes; only CreateList is added.

Imports System.Windows.Forms

Namespace ComControl

    Public Class ComClassicComboBox
        Inherits ComboBox

        ''' <summary>
        ''' Binds the table as the item source at once, so ValueMember, DisplayMember, Text and
        ''' SelectedIndex set right after take effect.
        ''' </summary>
        Public Sub CreateList(ByVal source As DataTable)
            ' A box with no parent has no BindingContext and would not bind.
            If Me.BindingContext Is Nothing Then Me.BindingContext = New BindingContext()
            Me.DataSource = source
        End Sub
    End Class

    Public Class ComClassicComboBox2
        Inherits ComboBox

        ''' <summary>
        ''' Binds the table as the item source at once, so ValueMember, DisplayMember, Text and
        ''' SelectedIndex set right after take effect.
        ''' </summary>
        Public Sub CreateList(ByVal source As DataTable)
            ' A box with no parent has no BindingContext and would not bind.
            If Me.BindingContext Is Nothing Then Me.BindingContext = New BindingContext()
            Me.DataSource = source
        End Sub
    End Class

End Namespace
