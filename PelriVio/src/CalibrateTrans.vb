Imports System.ComponentModel
Imports System.Convert
Imports Dwg
Imports ClassLibrary2
Imports AlfamaticBasic
Imports System.Net.Mime.MediaTypeNames

Public Class CalibrateTrans

    ''' <summary>
    ''' Child controls stay Nothing until InitializeComponent runs, so keep it first.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub
End Class
