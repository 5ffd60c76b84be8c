' A collection of archives that can also be emptied in one call through DeleteAll.
Imports Dallaza
Imports Dallaza.Communication


Public Interface IArchivesStructure
    Inherits ICollection

    Sub DeleteAll()

End Interface
