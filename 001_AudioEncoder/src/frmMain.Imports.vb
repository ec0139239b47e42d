#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Threading
Imports elveVan
Imports System.Threading.Thread
Imports System.Timers
Imports System.Data.SqlClient
Imports System.Security.Cryptography


#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form designer"
#End Region

End Class
