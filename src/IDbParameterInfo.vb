Option Strict On
Option Explicit On

''' <summary>
''' A procedure or code parameter. It adds nothing to the base field members that
''' DatabaseLoader fills from the parameter rowset.
''' </summary>
Public Interface IDbParameterInfo
  Inherits IDbFieldBaseInfo
End Interface
