''' <summary>
''' The scroller widget is not among these files; WidgetBgnd only tests for it (hovering its
''' trigger part shows the trigger). MustInherit, so the widget registry skips it.
''' </summary>
Public MustInherit Class scrollerV
    Inherits fentanor.wc
End Class
