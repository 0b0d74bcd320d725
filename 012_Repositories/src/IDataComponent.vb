''' <summary>
''' Repository whose changes are saved within a caller-supplied data component context.
''' </summary>
Public Interface IDataComponent
  Inherits Models.IRepository

  Overloads Sub SaveChanges(context As DataComponentContext)

End Interface
