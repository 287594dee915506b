#Region "Imports..."

Imports System.Resources
Imports SmartIBank.Components
Imports SmartIBank.Classes

#End Region

Public Class svr50020SessionManagement

    ''' <summary>
    ''' Holds an event sink manager that other code assigns and reads through this property.
    ''' </summary>
    Public Property myEventSinkManager As RemObjects.SDK.Server.EventSinkManager

End Class
