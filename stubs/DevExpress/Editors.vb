' Stand-in for the DevExpress WinForms editors, built on System.Windows.Forms: only the members that
' the library calls, written from those callers.

Namespace DevExpress.XtraEditors.Controls
    Public Class LookUpColumnInfo
        Public ReadOnly Property FieldName As String
        Public ReadOnly Property Caption As String
        Public Property Visible As Boolean = True

        Public Sub New(fieldName As String, caption As String)
            Me.FieldName = fieldName
            Me.Caption = caption
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItemLookUpEdit
        Public ReadOnly Property Columns As New List(Of Controls.LookUpColumnInfo)
        Public Property DataSource As Object
        Public Property ValueMember As String
        Public Property DisplayMember As String
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' A drop-down of the DisplayMember text of Properties.DataSource's rows; choosing a row sets
    ''' EditValue to its ValueMember value.
    ''' </summary>
    Public Class LookUpEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As New Repository.RepositoryItemLookUpEdit
        Public Property EditValue As Object

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Doldur()
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            Doldur()
            MyBase.OnDropDown(e)
        End Sub

        Private Sub Doldur()
            Items.Clear()
            For Each r As DataRow In CType(Properties.DataSource, DataTable).Rows
                Items.Add(r(Properties.DisplayMember).ToString())
            Next
        End Sub

        Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
            EditValue = CType(Properties.DataSource, DataTable).Rows(SelectedIndex)(Properties.ValueMember)
            MyBase.OnSelectionChangeCommitted(e)
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down of Properties.Items; the control is its own Properties.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As ComboBoxEdit
            Get
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>
    ''' EditValue holds the typed text, or the value set in code (text or a number).
    ''' </summary>
    Public Class TextEdit
        Inherits TextBox

        Private Deger As Object

        Public Property EditValue As Object
            Get
                Return Deger
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", value.ToString())
                Deger = value
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            Deger = Text
            MyBase.OnTextChanged(e)
        End Sub
    End Class

    ''' <summary>
    ''' EditValue is a Date, Nothing until one is set or picked.
    ''' </summary>
    Public Class DateEdit
        Inherits DateTimePicker

        Private Deger As Object

        Public Property EditValue As Object
            Get
                Return Deger
            End Get
            Set(value As Object)
                If value IsNot Nothing Then Me.Value = Tarih(value)
                Deger = value
            End Set
        End Property

        Protected Overridable Function Tarih(deger As Object) As Date
            Return CDate(deger)
        End Function

        Protected Overridable Function Secilen() As Object
            Return Value
        End Function

        Protected Overrides Sub OnValueChanged(e As EventArgs)
            Deger = Secilen()
            MyBase.OnValueChanged(e)
        End Sub
    End Class

    ''' <summary>
    ''' EditValue is a DateTimeOffset, Nothing until one is set or picked.
    ''' </summary>
    Public Class DateTimeOffsetEdit
        Inherits DateEdit

        Protected Overrides Function Tarih(deger As Object) As Date
            Return CType(deger, DateTimeOffset).DateTime
        End Function

        Protected Overrides Function Secilen() As Object
            Return New DateTimeOffset(Value)
        End Function
    End Class
End Namespace
