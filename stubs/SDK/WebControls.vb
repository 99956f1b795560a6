' Stand-in for the store's SDK (TorriTra.WebControls and TorriTra.Utilities): the base of the
' plug-ins' editors and the random numbers the processors use.
Imports System.Web.UI

Namespace WebControls

    ''' <summary>
    ''' A control that builds its children in CreateChildControls and renders them itself. As a
    ''' naming container it gives its children unique IDs on the page, so their posted values
    ''' and clicks find them again on postback.
    ''' </summary>
    Public MustInherit Class CompositeControl
        Inherits Control
        Implements INamingContainer
    End Class

End Namespace

Namespace Utilities

    Public NotInheritable Class RandomNumbers
        Private Shared ReadOnly _Random As New Random

        ''' <summary>
        ''' A random whole number from minValue to maxValue, both included.
        ''' </summary>
        Public Shared Function RandomInteger(ByVal maxValue As Integer, ByVal minValue As Integer) As Integer
            SyncLock _Random
                Return _Random.Next(minValue, maxValue + 1)
            End SyncLock
        End Function
    End Class

End Namespace
