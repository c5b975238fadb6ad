Namespace UpsertDestinationTask

	''' <summary>
	''' Contains task-specific constants.
	''' </summary>
	''' <remarks></remarks>
	Public NotInheritable Class Constants
		''' <summary>
		''' The name of the image displayed for the task.
		''' </summary>
		''' <remarks>
		''' The icon file has to be in the same directory as the component; otherwise you
		''' receive a System.Windows.Forms.ExternalException (0x80004005) error with the
		''' errror message "Error creating the Windows Form control". To use an icon file in a
		''' folder that requires elevated access, run Visual Studio as administrator. (For example,
		''' right-click Microsoft Visual Studio 2008 icon in the Start menu and then click Run
		''' as administrator.) In SQL Server 2008 and in SQL Server 2005 SP2 Cumulative Update
		''' package 3, the DTS Designer checks for the existence of the icon file before it
		''' attempts to load the image at design time. 
		''' </remarks>
		Public Const IconFile = "ZENMEFEN.TaskFactory.Upsert.ico"

		''' <summary>
		''' Assembly-qualified type name: the namespace, assembly, version, culture and public key
		''' token must all match the built UI assembly, or the designer cannot load the editor.
		''' </summary>
		Public Const UiTypeName = "ZENMEFEN.TaskFactory.UpsertDestinationTask.UI.UpsertDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral," & _
									"PublicKeyToken=47acf905d0337c39"


		''' <summary>
		''' Private constructor keeps this a constants-only holder that cannot be created.
		''' </summary>
		Private Sub New()
		End Sub

	End Class
End Namespace
