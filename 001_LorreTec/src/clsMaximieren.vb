' Shared flags and sizes any code may change: Tischplan_erzeugt, Tischlaenge and Tischhoehe
' starting at 25, twelve Pnl…_akt flags starting False, and POSmax, False by default.
Option Strict Off
Option Explicit On
Public Class clsMaximieren

    Public Shared Tischplan_erzeugt As Boolean = False
    Public Shared Tischlaenge As Integer = 25
    Public Shared Tischhoehe As Integer = 25
    Public Shared Pnl1_akt As Boolean = False
    Public Shared Pnl2_akt As Boolean = False
    Public Shared Pnl3_akt As Boolean = False
    Public Shared Pnl4_akt As Boolean = False
    Public Shared Pnl5_akt As Boolean = False
    Public Shared Pnl6_akt As Boolean = False
    Public Shared Pnl7_akt As Boolean = False
    Public Shared Pnl8_akt As Boolean = False
    Public Shared Pnl9_akt As Boolean = False
    Public Shared Pnl10_akt As Boolean = False
    Public Shared Pnl11_akt As Boolean = False
    Public Shared Pnl12_akt As Boolean = False
    Public Shared POSmax As Boolean


End Class
