Option Explicit On
Option Strict On

Imports System
Imports System.Windows.Forms

Imports RMA.OpenNURBS

Namespace GUI.RibbonControl

  ''' <summary>
  ''' Specifies a MouseEventsArgs with support for the active object model. Usually you will pass one of these
  ''' arguments into a Mouse Event Function inside an EH_RibbonPanel/Tab/UI object.
  ''' </summary>
  Public Class EH_RibbonMouseEventArgs
    Inherits MouseEventArgs

    Protected m_activeobject As IEH_RibbonInteractiveObject
    Protected m_release As Boolean = False

    ''' <summary>
    ''' Initialize a new RibbonMouseEventArgs holder from a standard mouseeventargs object.
    ''' </summary>
    ''' <param name="e">Mouse event args to import.</param>
    Public Sub New(ByVal e As MouseEventArgs)
      ' Only the button, click count, position and wheel delta are copied. The new instance starts
      ' with no active object and Release set to False.
      MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
    End Sub

    ''' <summary>
    ''' Initialize a new RibbonMouseEventArgs holder from a standard mouseeventargs object.
    ''' </summary>
    ''' <param name="e">Mouse event args to import</param>
    ''' <param name="nActiveObject">Initial active object of the stack. This is usually set to a UI object.</param>
    Public Sub New(ByVal e As MouseEventArgs, ByVal nActiveObject As IEH_RibbonInteractiveObject)
      Me.New(e)
      m_activeobject = nActiveObject
    End Sub

    ''' <summary>
    ''' Removes all active objects from memory. This also sets the Release flag to false.
    ''' </summary>
    Public Sub Reset()
      m_activeobject = Nothing
      m_release = False
    End Sub

    ''' <summary>
    ''' Retrieve the currently active object. This usually yields the UI object that receives the mouse.
    ''' </summary>
    Public ReadOnly Property ActiveObject() As IEH_RibbonInteractiveObject
      Get
        Return m_activeobject
      End Get
    End Property

    ''' <summary>
    ''' Returns True if there is an active object, False otherwise.
    ''' </summary>
    Public ReadOnly Property IsActiveObject() As Boolean
      Get
        Return Not (m_activeobject Is Nothing)
      End Get
    End Property

    ''' <summary>
    ''' Returns True if the active object was released from the stack.
    ''' </summary>
    Public ReadOnly Property Release() As Boolean
      Get
        Return m_release
      End Get
    End Property

    ''' <summary>
    ''' Sets the stack to a new object. Usually you would call the method in OnMouseEnter rather than call this method 
    ''' directly.
    ''' </summary>
    ''' <param name="nObject">New object to set as the active object.</param>
    Public Sub NewActiveObject(ByVal nObject As IEH_RibbonInteractiveObject)
      ' Setting a new active object also clears any earlier release.
      m_activeobject = nObject
      m_release = False
    End Sub

    ''' <summary>
    ''' Releases the active object from the stack. This does not deactivate the active object.
    ''' </summary>
    Public Sub ReleaseActiveObject()
      ' Unlike Reset, this leaves Release True. That records that the object was released and not
      ' simply cleared.
      m_activeobject = Nothing
      m_release = True
    End Sub

    ''' <summary>
    ''' Releases the active object from the stack. This does not deactivate the active object.
    ''' </summary>
    ''' <param name="owner_filter"></param>
    ''' <remarks>This function will not perform any task unless the active object is the owner_filter. Therefore, calling this function
    ''' with a filter set to a UI object will not release the active object if it is not the specified object.</remarks>
    Public Sub ReleaseActiveObject(ByVal owner_filter As IEH_RibbonInteractiveObject)
      ' This is a reference comparison. A Nothing filter matches when there is no active object,
      ' and then Release still becomes True.
      If owner_filter IsNot m_activeobject Then Exit Sub
      m_activeobject = Nothing
      m_release = True
    End Sub

  End Class

End Namespace
