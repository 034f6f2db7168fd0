' Counter section, by the section number that HealthCntrBuilder.ResetDefaultCollection and the
' builder's section list use.
Public Enum GroupId
    General = 0
    WebServer = 1
    SqlServer = 2
End Enum
