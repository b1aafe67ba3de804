' Stand-in for Telerik UI for WinForms (a commercial control suite that can't be had here): the
' drop-down style and the drop-down list that Configurazioni.MyComboBox stands on, built on the
' Windows Forms ComboBox.
Namespace Telerik.WinControls

    Public Enum RadDropDownStyle
        DropDown
        DropDownList
    End Enum

End Namespace

Namespace Telerik.WinControls.UI

    Public Class RadDropDownList
        Inherits ComboBox

        ''' <summary>
        ''' DropDownList lets the user only pick an item; DropDown also lets the text be typed.
        ''' </summary>
        Public Shadows Property DropDownStyle As RadDropDownStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, RadDropDownStyle.DropDownList, RadDropDownStyle.DropDown)
            End Get
            Set(value As RadDropDownStyle)
                MyBase.DropDownStyle = If(value = RadDropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        ''' <summary>
        ''' A list bound before it is placed on its form is bound again once placed: under Mono it
        ''' would otherwise stay empty.
        ''' </summary>
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If DataSource Is Nothing OrElse Items.Count > 0 OrElse BindingContext Is Nothing Then Exit Sub
            Dim origine As Object = DataSource
            Dim visualizza As String = DisplayMember
            Dim valore As String = ValueMember
            DataSource = Nothing
            DataSource = origine
            DisplayMember = visualizza
            ValueMember = valore
        End Sub

    End Class

End Namespace
