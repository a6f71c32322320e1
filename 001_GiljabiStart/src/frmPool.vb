' When WB finishes loading a document, sets RunCheck_Pool to True and disposes this form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Friend Class frmPool
	Inherits System.Windows.Forms.Form
	
	
	Private Sub WB_DocumentCompleted(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB.DocumentCompleted
		
		RunCheck_Pool = True
		Me.Dispose()
	End Sub
End Class
