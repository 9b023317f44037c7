Imports System.Threading
Imports System.Threading.Thread
Imports System.Drawing.Brushes

Imports System.Data.SqlServerCe
Imports System.ComponentModel
Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


End Class
