Partial Class AssortCtr
    Inherits TreeGridDetail

End Class
