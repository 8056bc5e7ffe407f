Option Strict On

Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Text.Encoding
Imports System.Windows.Controls
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.IO.StringReader
Imports System.IO.StringWriter


Partial Public Class MainWindow    
End Class
