Public Delegate Sub OnButtonClickEventHandler(ByVal button As Wizard.WizButtonEnum, ByVal pageIndex As Integer)
Public Delegate Sub OnPageUnloadEventHandler(ByVal pageIndex As Integer)
Public Delegate Sub OnPageLoadEventHandler(ByVal pageIndex As Integer)
Public Delegate Sub OnFinishEventHandler(ByVal pageIndex As Integer)
Public Delegate Sub OnCancelEventHandler(ByVal pageIndex As Integer)

''' <summary>
''' One page of the wizard: the designer's tab page at its position in PagesTC.
''' </summary>
Public Class WizPage

    Public ReadOnly Page As TabPage
    Public ReadOnly Index As Integer

    Public Sub New(ByVal page As TabPage, ByVal index As Integer)
        Me.Page = page
        Me.Index = index
    End Sub

End Class
