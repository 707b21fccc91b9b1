' Stand-in for the Infragistics text editor (namespace Infragistics.Win.UltraWinEditors): a text
' box that a grid column can use as its EditorComponent, so the column's cells take its PasswordChar.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinEditors
    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
