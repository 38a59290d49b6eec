' Shows one of two images on a tab, chosen by a dirty flag. The DirtyImage, CleanImage and Dirty
' setters each store a new value only when it differs from the current one, then call SetImage.
' SetImage reads all three current values, so they can be set in any order.
Imports System.ComponentModel
Imports System.Windows.Forms.Design

<DesignerCategory("code"), ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.None)> _
Public Class DocumentTab
  Inherits Tab

  Private _dirty As Boolean
  Private _dirtyImage As Image
  Private _cleanImage As Image

  Friend Property DirtyImage() As Image
    Get
      Return _dirtyImage

    End Get
    Set(ByVal value As Image)
      If value IsNot _dirtyImage Then
        _dirtyImage = value
        SetImage()

      End If

    End Set


  End Property

  Friend Property CleanImage() As Image
    Get
      Return _cleanImage

    End Get
    Set(ByVal value As Image)
      If value IsNot _cleanImage Then
        _cleanImage = value
        SetImage()

      End If

    End Set


  End Property

    Friend Property Dirty() As Boolean
        Get
            Return _dirty

        End Get
        Set(ByVal value As Boolean)
            If value <> _dirty Then
                _dirty = value
                SetImage()

            End If

        End Set


    End Property

  ''' <summary>
  ''' If Dirty is True and DirtyImage is Nothing, Image is set to Nothing even when CleanImage holds
  ''' an image.
  ''' </summary>
  Private Sub SetImage()
    If Me.Dirty Then
      Me.Image = Me.DirtyImage

    Else
      Me.Image = Me.CleanImage

    End If


  End Sub



End Class
