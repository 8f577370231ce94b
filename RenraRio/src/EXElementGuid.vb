' Numbers every element kind and ties each number to a class: symbol kinds take 200xx values with
' classes from XDbSymble, and instance kinds take 100xx values with classes from XDbInstance. Each
' member's EXElementType attribute gives its class and names its counterpart member. The shown
' pairs keep the same last two digits, so SyBeam 20006 and InsBeam 10006 name each other. Adding a
' kind therefore takes two members, a 200xx symbol and a 100xx instance with the matching suffix,
' each attribute naming the other.
Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble

''' <summary>
''' 记录所有元素Guid
''' </summary>
Public Enum EXElementGuid
    ''' <summary>
    ''' Attribute arguments may name members declared further down, such as InsAxis here, because
    ''' enum members are constants resolved at compile time regardless of order.
    ''' </summary>
    <EXElementType(GetType(XSymbleAxis), EXElementGuid.InsAxis)>
    SyAxis = 20001
    <EXElementType(GetType(XInstanceAxis), EXElementGuid.SyAxis)>
    InsAxis = 10001
    <EXElementType(GetType(XSymbleColunmRect), EXElementGuid.InsColumnRect)>
    SyColumnRect = 20002
    <EXElementType(GetType(XSymbleColunmCircle), EXElementGuid.InsColumnCirle)>
    SyColumnCirle = 20003
    <EXElementType(GetType(XSymbleColunmSpecial), EXElementGuid.InsColumnSpecial)>
    SyColumnSpecial = 20004
    <EXElementType(GetType(XInstanceColumnRect), EXElementGuid.SyColumnRect)>
    InsColumnRect = 10002
    <EXElementType(GetType(XInstanceColumnCircle), EXElementGuid.SyColumnCirle)>
    InsColumnCirle = 10003
    <EXElementType(GetType(XInstanceColumnSpecial), EXElementGuid.SyColumnSpecial)>
    InsColumnSpecial = 10004
    <EXElementType(GetType(XSymbleFoundationBeam), EXElementGuid.InsFoundationBeam)>
    SyFoundationBeam = 20005
    <EXElementType(GetType(XInstanceFoundationBeam), EXElementGuid.SyFoundationBeam)>
    InsFoundationBeam = 10005
    <EXElementType(GetType(XSymbleBeam), EXElementGuid.InsBeam)>
    SyBeam = 20006
    <EXElementType(GetType(XInstanceBeam), EXElementGuid.SyBeam)>
    InsBeam = 10006
    ''' <summary>
    ''' Isolated foundations have six pairs, 20007 to 20012 with 10007 to 10012, each pair with its
    ''' own symbol and instance class.
    ''' </summary>
    <EXElementType(GetType(XSymbleIFFirst), EXElementGuid.InsIFFirst)>
    SyIFFirst = 20007
    <EXElementType(GetType(XSymbleIFSecond), EXElementGuid.InsIFSecond)>
    SyIFSecond = 20008
    <EXElementType(GetType(XSymbleIFThired), EXElementGuid.InsIFThired)>
    SyIFThired = 20009
    <EXElementType(GetType(XSymbleIFSpecial), EXElementGuid.InsIFSpecial)>
    SyIFSpecial = 20010
    <EXElementType(GetType(XSymbleIFSlope), EXElementGuid.InsIFShope)>
    SyIFShope = 20011
    <EXElementType(GetType(XSymbleIFInvertedPrism), EXElementGuid.InsIFPrism)>
    SyIFPrism = 20012
    <EXElementType(GetType(XInsIFFirst), EXElementGuid.SyIFFirst)>
    InsIFFirst = 10007
    <EXElementType(GetType(XInstanceIFSecond), EXElementGuid.SyIFSecond)>
    InsIFSecond = 10008
    <EXElementType(GetType(XInstanceIFThired), EXElementGuid.SyIFThired)>
    InsIFThired = 10009
    <EXElementType(GetType(XInstanceIFSpecial), EXElementGuid.SyIFSpecial)>
    InsIFSpecial = 10010
    <EXElementType(GetType(XInstanceIFShope), EXElementGuid.SyIFShope)>
    InsIFShope = 10011
    <EXElementType(GetType(XInstanceIFPrism), EXElementGuid.SyIFPrism)>
    InsIFPrism = 10012
    <EXElementType(GetType(XSymbleCoreWall), EXElementGuid.InsCoreWall)>
    SyCoreWall = 20013
    <EXElementType(GetType(XInstanceCoreWall), EXElementGuid.SyCoreWall)>
    InsCoreWall = 10013
    <EXElementType(GetType(XSymbleBrickWall), EXElementGuid.InsBrickWall)>
    SyBrickWall = 20014
    <EXElementType(GetType(XInstanceBrickWall), EXElementGuid.SyBrickWall)>
    InsBrickWall = 10014
    <EXElementType(GetType(XSymbleBoard), EXElementGuid.InsBoard)>
    SyBoard = 20015
    <EXElementType(GetType(XInstanceBoard), EXElementGuid.SyBoard)>
    InsBoard = 10015
    ''' <summary>
    ''' Doors and windows are declared symbol, symbol, instance, instance, but pairing goes by
    ''' attribute and value, not by declaration order.
    ''' </summary>
    <EXElementType(GetType(XSymbleDoor), EXElementGuid.InsDoor)>
    SyDoor = 20016
    <EXElementType(GetType(XSymbleWindow), EXElementGuid.InsWindow)>
    SyWindow = 20017
    <EXElementType(GetType(XInstanceDoor), EXElementGuid.SyDoor)>
    InsDoor = 10016
    <EXElementType(GetType(XInstanceWindow), EXElementGuid.SyWindow)>
    InsWindow = 10017

    ''' <summary>
    ''' Board subkinds 18 to 21 follow the same pairing; SyBoardMj 20018 names InsBoardMj 10018, and
    ''' the reverse holds.
    ''' </summary>
    <EXElementType(GetType(XSymbleBoardMj), EXElementGuid.InsBoardMj)>
    SyBoardMj = 20018
    <EXElementType(GetType(XSymbleBoardDj), EXElementGuid.InsBoardDj)>
    SyBoardDj = 20019
    <EXElementType(GetType(XSymbleBoardKbmj), EXElementGuid.InsBoardKbmj)>
    SyBoardKbmj = 20020
    <EXElementType(GetType(XSymbleBoardFj), EXElementGuid.InsBoardFj)>
    SyBoardFj = 20021
    <EXElementType(GetType(XInstanceBoardMj), EXElementGuid.SyBoardMj)>
    InsBoardMj = 10018
    <EXElementType(GetType(XInstanceBoardDj), EXElementGuid.SyBoardDj)>
    InsBoardDj = 10019
    <EXElementType(GetType(XInstanceBoardKbmj), EXElementGuid.SyBoardKbmj)>
    InsBoardKbmj = 10020
    <EXElementType(GetType(XInstanceBoardFj), EXElementGuid.SyBoardFj)>
    InsBoardFj = 10021

    <EXElementType(GetType(XSymbleRaftFoundationBoard), EXElementGuid.InsRaftFoundationBoard)>
    SyRaftFoundationBoard = 20022
    <EXElementType(GetType(XInstanceRaftFoundationBoard), EXElementGuid.SyRaftFoundationBoard)>
    InsRaftFoundationBoard = 10022

    ''' <summary>
    ''' This is the highest pair, so the next kind would take 20024 and 10024 to keep the suffix
    ''' pattern.
    ''' </summary>
    <EXElementType(GetType(XSymbleColumnRebar), EXElementGuid.InsColumnRebar)>
    SyColumnRebar = 20023
    <EXElementType(GetType(XInstanceColumnRebar), EXElementGuid.SyColumnRebar)>
    InsColumnRebar = 10023

End Enum
