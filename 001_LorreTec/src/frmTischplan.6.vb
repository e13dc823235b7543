Option Explicit On 

Imports TouchscreenKeyboard
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.Common
Imports TischplanClasses
Imports CommonClasses
Imports System.Text.Encoding

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form
#Region " Vom Designer generiert"

#End Region

End Class
