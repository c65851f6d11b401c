' Stand-in for DevExpress WinForms (not served), built on Windows Forms: check box, spin and combo editors on CheckBox, NumericUpDown and ComboBox.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            AddHandler Properties.Changed, Sub(s, e) ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemCheckEdit()
        Public Property ToolTipController As ToolTipController

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(value)
            End Set
        End Property

        Private Sub ApplyProperties()
            If Properties.Caption IsNot Nothing Then Text = Properties.Caption
            AutoSize = Properties.AutoWidth
        End Sub
    End Class

    ''' <summary>A NumericUpDown whose Value stays within Properties.MinValue..MaxValue (no limits while both are 0).</summary>
    Public Class SpinEdit
        Inherits NumericUpDown

        Public Sub New()
            Minimum = Decimal.MinValue
            Maximum = Decimal.MaxValue
            AddHandler Properties.Changed, Sub(s, e) ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemSpinEdit()
        Public Property ToolTipController As ToolTipController

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Me.Value = CDec(value)
            End Set
        End Property

        Private Sub ApplyProperties()
            Increment = Properties.Increment
            If Properties.MinValue <> Properties.MaxValue Then
                Maximum = Properties.MaxValue
                Minimum = Properties.MinValue
            End If
        End Sub
    End Class

    ''' <summary>A ComboBox; Properties.TextEditStyle = HideTextEditor makes it a drop-down list.</summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Private ReadOnly _properties As RepositoryItemComboBox
        Private _editValue As Object

        Public Sub New()
            _properties = New RepositoryItemComboBox(Me)
            AddHandler _properties.Changed, Sub(s, e) ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return _properties
            End Get
        End Property

        Public Property ToolTipController As ToolTipController

        Public Property EditValue As Object
            Get
                ' Unlike DevExpress, where EditValue returns the value last assigned, this getter
                ' returns the selected item or else the box's Text. A value missing from Items
                ' therefore comes back as text rather than as itself.
                Return If(SelectedItem, CObj(Text))
            End Get
            Set(value As Object)
                _editValue = value
                SelectedIndex = Items.IndexOf(value)
                If SelectedIndex < 0 AndAlso DropDownStyle <> ComboBoxStyle.DropDownList Then Text = CStr(value)
            End Set
        End Property

        Private Sub ApplyProperties()
            DropDownStyle = If(_properties.TextEditStyle = TextEditStyles.HideTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            If SelectedIndex < 0 AndAlso _editValue IsNot Nothing Then SelectedIndex = Items.IndexOf(_editValue)
        End Sub
    End Class

End Namespace
