Imports System.IO
Imports System.Threading
Imports SdlDotNet.Media
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports SdlDotNet.Core
Imports SdlDotNet.Graphics

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
