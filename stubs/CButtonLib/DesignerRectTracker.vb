' Stand-in for the CButtonLib library, written from RTMButton's designer code: a point of a
' CButton's fill that the designer can drag, kept as a rectangle and an on/off flag.
Public Class DesignerRectTracker
    Public Property IsActive As Boolean
    Public Property TrackerRectangle As RectangleF
End Class
