' Holds one saved report filter: its name, an untyped criteria object and a dirty flag. The
' properties only store and return values, and none of them sets IsDirty, so callers decide when
' the criteria count as changed. The ProgId attribute gives COM clients a name to create it by.
Option Strict Off
Option Explicit On

Namespace EvreVik
<System.Runtime.InteropServices.ProgId("ReportCriteriaInfo_NET.ReportCriteriaInfo")> Public Class ReportCriteriaInfo
	
	Private mstrFilterCriteriaName As String
	Private mblnIsDirty As Boolean
	''' <summary>
	''' Typed as Object, so any criteria value can be stored without conversion.
	''' </summary>
	Private mvrptCriteria As Object
	
    Public Property FilterCriteriaName() As String
        Get
            FilterCriteriaName = mstrFilterCriteriaName
        End Get
        Set(ByVal Value As String)
            mstrFilterCriteriaName = Value
        End Set
    End Property

    Public Property ReportCriteria() As Object
        Get
            ReportCriteria = mvrptCriteria
        End Get
        Set(ByVal Value As Object)
            mvrptCriteria = Value
        End Set
    End Property

    Public Property IsDirty() As Boolean
        Get
            IsDirty = mblnIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mblnIsDirty = Value
        End Set
    End Property
	
	Private Sub Class_Initialize_Renamed()
		On Error Resume Next
		If Not IsNothing(mvrptCriteria) Then
			mvrptCriteria = Nothing
		End If
	End Sub
	
	''' <summary>
	''' Construction runs Class_Initialize_Renamed, which clears the criteria reference.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
End Class
End Namespace
