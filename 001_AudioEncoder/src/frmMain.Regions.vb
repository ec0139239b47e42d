Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Read Only / 全般"
#End Region

#Region "Private / 全般"
#End Region
#Region "LeftPanel - Input"
#End Region
#Region "Tag panel"

#End Region

End Class
