Imports kzDecoderCore
Imports elveVan

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "


#End Region


End Class
