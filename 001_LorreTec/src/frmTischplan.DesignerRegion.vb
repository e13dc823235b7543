Option Explicit On 

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic
Imports System.Data.Common
Imports System.Text.Encoding

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form
#Region " Vom Designer generiert"

#End Region

End Class
