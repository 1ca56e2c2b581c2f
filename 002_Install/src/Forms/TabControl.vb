Namespace Global.LanraLor.Forms.Controls

    ''' <summary>
    ''' A TabControl whose tab strip can be hidden, so the wizard moves between its pages in code.
    ''' </summary>
    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        Private _hideTabs As Boolean

        Public Property HideTabs As Boolean
            Get
                Return _hideTabs
            End Get
            Set(ByVal value As Boolean)
                _hideTabs = value
                If value Then
                    Appearance = TabAppearance.FlatButtons
                    ItemSize = New Size(0, 1)
                    SizeMode = TabSizeMode.Fixed
                End If
                Invalidate()
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                If _hideTabs Then Return ClientRectangle
                Return MyBase.DisplayRectangle
            End Get
        End Property

    End Class

End Namespace
