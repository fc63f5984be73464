' A dialog that shows a container's distinguished name read-only and lets the user choose whether
' sub-containers are included. The caller sets ContainerInfoObject before showing the form. The
' first activation copies the object's values into the controls, OK writes the checkbox back to
' that object, and Cancel closes without changing it.
Option Strict Off
Option Explicit On
Namespace Reporting
Friend Class ContainerOptionsForm
	Inherits System.Windows.Forms.Form

	Dim m_Container As EVRENOManager60.Support.ContainerInfo
	''' <summary>
	''' Ensures the controls are filled only on the first activation, so reactivating the form does
	''' not overwrite the user's unsaved checkbox change.
	''' </summary>
	Dim m_ActivateCalled As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' With no container set, OK just closes.
		If Not m_Container Is Nothing Then
			If chkIncludeSubContainers.CheckState = System.Windows.Forms.CheckState.Checked Then
				m_Container.IncludeSubContainers = True
			Else
				m_Container.IncludeSubContainers = False
			End If
		End If
				
		Me.Close()
	End Sub
	
	
	Private Sub frmContainerOptions_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		If Not m_ActivateCalled Then
			m_ActivateCalled = True
			
			Me.Refresh()

            If Not m_Container Is Nothing Then

				txtContainerPath.Text = m_Container.DistinguishedName
				If m_Container.IncludeSubContainers Then
					chkIncludeSubContainers.CheckState = System.Windows.Forms.CheckState.Checked
				Else
					chkIncludeSubContainers.CheckState = System.Windows.Forms.CheckState.Unchecked
				End If
			End If
		End If
	End Sub
	
	Private Sub frmContainerOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		txtContainerPath.ReadOnly = True
		m_ActivateCalled = False
		Me.Text = "Container Options"
	End Sub
	
	''' <summary>
	''' The form edits the passed object in place, so the caller sees the result through its own
	''' reference.
	''' </summary>
	Public WriteOnly Property ContainerInfoObject() As EVRENOManager60.Support.ContainerInfo
		Set(ByVal value As EVRENOManager60.Support.ContainerInfo)
			m_Container = value
		End Set
	End Property
End Class
End Namespace
