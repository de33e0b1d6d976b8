#Region " Option "
Option Explicit On
Option Strict On
#End Region

Imports System
Imports System.Drawing.SystemIcons
Imports System.Object
Imports System.BitConverter
Imports System.IO.Ports
Imports System.Threading
Imports Microsoft.VisualBasic

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

End Class
