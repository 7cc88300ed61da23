' Declares an empty Windows Forms form, accessible only within its assembly.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms.Screen

Friend Class frmFormEditor
    Inherits System.Windows.Forms.Form

End Class
