Imports System.Data.SQLite
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Math
Partial Public Class SerialNoRepModule

End Class
