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

        ''' <summary>
        ''' The typed text sits in an inner text box that is handed each key after the list has
        ''' shown it to the window's key preview; the window does not see it a second time.
        ''' </summary>
        Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean
            Return False
        End Function

        Private Gestore As CurrencyManager

        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            MyBase.OnDataSourceChanged(e)
            Osserva()
        End Sub

        Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
            MyBase.OnBindingContextChanged(e)
            Osserva()
        End Sub

        Private Sub Osserva()
            If DataManager Is Gestore Then Exit Sub
            If Gestore IsNot Nothing Then RemoveHandler Gestore.ItemChanged, AddressOf Gestore_ItemChanged
            Gestore = DataManager
            If Gestore IsNot Nothing Then AddHandler Gestore.ItemChanged, AddressOf Gestore_ItemChanged
        End Sub

        ''' <summary>
        ''' When the bound list is reloaded (sorted, filtered) the selection goes back to the list's
        ''' current position instead of staying empty.
        ''' </summary>
        Private Sub Gestore_ItemChanged(sender As Object, e As ItemChangedEventArgs)
            If e.Index = -1 AndAlso SelectedIndex = -1 AndAlso Gestore.Count > 0 Then SelectedIndex = Gestore.Position
        End Sub

    End Class

End Namespace
