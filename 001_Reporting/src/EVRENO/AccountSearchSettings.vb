Imports EVRENO.Helper.Types
Imports Microsoft.VisualBasic.CompilerServices
Imports EVRENOManager60.Settings.Query
Imports EVRENOManager60.Support.Common

Namespace EVRENO
''' <summary>
''' Plain settings holder with no logic: every property starts at its type default (Nothing, 0)
''' until a caller assigns it.
''' </summary>
Public Class AccountSearchSettings

    Public Property strUserName() As String
    Public Property strPassWord() As String
    Public Property CurrentConnectionID() As String
    Public Property strDomainName() As String
    Public Property strDCName() As String
    Public Property DCInputOption() As Short
    ''' <summary>
    ''' Defines the reason for closing the account search
    ''' </summary>
    ''' <value>return following values: 0 -> Close dialog (no connections); 1 -> Close dialog (use new connection); 2 -> Return to connection window</value>
    ''' <returns>Integer value describing if user wants to return to connections windows</returns>
    ''' <remarks></remarks>
    Public Property CloseReason As Integer

    Public Property SelectedAccount() As AccountType
    ''' <summary>
    ''' No list is created here, so this is Nothing until a caller assigns one.
    ''' </summary>
    Public Property CurrentFilterList As List(Of String())

End Class
End Namespace
