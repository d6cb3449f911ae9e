' Wraps OPC DA item changes as command objects. Execute runs the subclass's OnExecute, turns any
' exception into a logged failure, and counts failures per instance. The update command reuses the
' add command's stored controller and item, replacing only AddItem with UpdateItem.
Imports Bribelio.DortaTra.Opc

Namespace OpcServer
  Public MustInherit Class OpcServerCommand
    Protected m_opcServerController As OpcServerController = Nothing
    ''' <summary>
    ''' Only ever incremented here, so it counts failures over the command object's lifetime.
    ''' </summary>
    Protected m_iFailureCount As Integer = 0

    Protected MustOverride Function OnExecute() As Boolean

    Public Sub New(controller As OpcServerController)
      ' nop
      m_opcServerController = controller
    End Sub

    Public ReadOnly Property Controller() As OpcServerController
      Get
        Return m_opcServerController
      End Get
    End Property

    Public ReadOnly Property FailureCount() As Integer
      Get
        Return m_iFailureCount
      End Get
    End Property

    ''' <summary>
    ''' Returns False both when OnExecute reports failure and when it throws. Either way,
    ''' FailureCount grows by one.
    ''' </summary>
    Public Function Execute() As Boolean
      ' nop

      Dim fRet As Boolean

      Try
        fRet = OnExecute()
      Catch ex As Exception
        Logging.DiagnosticServices.Log(ex)
        fRet = False
      End Try

      ' increment fail count
      If Not fRet Then
        m_iFailureCount += 1
      End If

      ' return success/fail 
      Return fRet
    End Function
  End Class

  Public Class OpcServerCommandAddDaItem
    Inherits OpcServerCommand
    Protected m_cfgItem As ConfigOpcDaItem

    Public Sub New(controller As OpcServerController, cfgItem As ConfigOpcDaItem)
      MyBase.New(controller)

      ' nop
      m_cfgItem = cfgItem
    End Sub

    Protected Overrides Function OnExecute() As Boolean
      ' check for no add item function
      If m_opcServerController Is Nothing Then
        ' A missing controller is reported as a failure rather than an exception, so it is also
        ' counted.
        Return False
      End If

      ' add item
      m_opcServerController.DA.AddItem(m_cfgItem)
      Return True
    End Function
  End Class

  Public Class OpcServerCommandUpdateDaItem
    Inherits OpcServerCommandAddDaItem
    Public Sub New(controller As OpcServerController, cfgItem As ConfigOpcDaItem)
      MyBase.New(controller, cfgItem)

      ' nop
    End Sub

    Protected Overrides Function OnExecute() As Boolean
      ' check for no update item function
      If m_opcServerController Is Nothing Then
        Return False
      End If

      ' update item
      m_opcServerController.DA.UpdateItem(m_cfgItem)
      Return True
    End Function
  End Class
End Namespace
