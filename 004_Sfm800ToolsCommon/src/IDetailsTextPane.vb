' Exposes a panel, its label and a rich text box as read-only controls.
Imports System.Windows.Forms

Public Interface IDetailsTextPane
    ReadOnly Property MyPanel As Panel
    ReadOnly Property MyLabel As Label
    ReadOnly Property MyRTB As RichTextBox
End Interface
