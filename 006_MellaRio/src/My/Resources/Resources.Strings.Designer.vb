Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Friend Module Resources

        Friend ReadOnly Property String1530() As String
            Get
                Return ResourceManager.GetString("String1530", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1531() As String
            Get
                Return ResourceManager.GetString("String1531", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1532() As String
            Get
                Return ResourceManager.GetString("String1532", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1533() As String
            Get
                Return ResourceManager.GetString("String1533", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1534() As String
            Get
                Return ResourceManager.GetString("String1534", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1535() As String
            Get
                Return ResourceManager.GetString("String1535", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1536() As String
            Get
                Return ResourceManager.GetString("String1536", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1537() As String
            Get
                Return ResourceManager.GetString("String1537", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1538() As String
            Get
                Return ResourceManager.GetString("String1538", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1539() As String
            Get
                Return ResourceManager.GetString("String1539", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String154() As String
            Get
                Return ResourceManager.GetString("String154", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1540() As String
            Get
                Return ResourceManager.GetString("String1540", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1541() As String
            Get
                Return ResourceManager.GetString("String1541", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1542() As String
            Get
                Return ResourceManager.GetString("String1542", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1543() As String
            Get
                Return ResourceManager.GetString("String1543", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1544() As String
            Get
                Return ResourceManager.GetString("String1544", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1545() As String
            Get
                Return ResourceManager.GetString("String1545", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1546() As String
            Get
                Return ResourceManager.GetString("String1546", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1547() As String
            Get
                Return ResourceManager.GetString("String1547", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1548() As String
            Get
                Return ResourceManager.GetString("String1548", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1549() As String
            Get
                Return ResourceManager.GetString("String1549", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String155() As String
            Get
                Return ResourceManager.GetString("String155", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1550() As String
            Get
                Return ResourceManager.GetString("String1550", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1551() As String
            Get
                Return ResourceManager.GetString("String1551", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1552() As String
            Get
                Return ResourceManager.GetString("String1552", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1553() As String
            Get
                Return ResourceManager.GetString("String1553", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1554() As String
            Get
                Return ResourceManager.GetString("String1554", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1555() As String
            Get
                Return ResourceManager.GetString("String1555", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1556() As String
            Get
                Return ResourceManager.GetString("String1556", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1557() As String
            Get
                Return ResourceManager.GetString("String1557", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1558() As String
            Get
                Return ResourceManager.GetString("String1558", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1559() As String
            Get
                Return ResourceManager.GetString("String1559", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String156() As String
            Get
                Return ResourceManager.GetString("String156", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1560() As String
            Get
                Return ResourceManager.GetString("String1560", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1561() As String
            Get
                Return ResourceManager.GetString("String1561", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1562() As String
            Get
                Return ResourceManager.GetString("String1562", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1563() As String
            Get
                Return ResourceManager.GetString("String1563", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1564() As String
            Get
                Return ResourceManager.GetString("String1564", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1565() As String
            Get
                Return ResourceManager.GetString("String1565", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1566() As String
            Get
                Return ResourceManager.GetString("String1566", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1567() As String
            Get
                Return ResourceManager.GetString("String1567", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1568() As String
            Get
                Return ResourceManager.GetString("String1568", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1569() As String
            Get
                Return ResourceManager.GetString("String1569", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String157() As String
            Get
                Return ResourceManager.GetString("String157", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1570() As String
            Get
                Return ResourceManager.GetString("String1570", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1571() As String
            Get
                Return ResourceManager.GetString("String1571", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1572() As String
            Get
                Return ResourceManager.GetString("String1572", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1573() As String
            Get
                Return ResourceManager.GetString("String1573", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1574() As String
            Get
                Return ResourceManager.GetString("String1574", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1575() As String
            Get
                Return ResourceManager.GetString("String1575", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1576() As String
            Get
                Return ResourceManager.GetString("String1576", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1577() As String
            Get
                Return ResourceManager.GetString("String1577", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1578() As String
            Get
                Return ResourceManager.GetString("String1578", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1579() As String
            Get
                Return ResourceManager.GetString("String1579", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String158() As String
            Get
                Return ResourceManager.GetString("String158", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1580() As String
            Get
                Return ResourceManager.GetString("String1580", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1581() As String
            Get
                Return ResourceManager.GetString("String1581", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1582() As String
            Get
                Return ResourceManager.GetString("String1582", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1583() As String
            Get
                Return ResourceManager.GetString("String1583", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1584() As String
            Get
                Return ResourceManager.GetString("String1584", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1585() As String
            Get
                Return ResourceManager.GetString("String1585", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1586() As String
            Get
                Return ResourceManager.GetString("String1586", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1587() As String
            Get
                Return ResourceManager.GetString("String1587", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1588() As String
            Get
                Return ResourceManager.GetString("String1588", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1589() As String
            Get
                Return ResourceManager.GetString("String1589", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String159() As String
            Get
                Return ResourceManager.GetString("String159", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1590() As String
            Get
                Return ResourceManager.GetString("String1590", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1591() As String
            Get
                Return ResourceManager.GetString("String1591", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1592() As String
            Get
                Return ResourceManager.GetString("String1592", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1593() As String
            Get
                Return ResourceManager.GetString("String1593", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1594() As String
            Get
                Return ResourceManager.GetString("String1594", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1595() As String
            Get
                Return ResourceManager.GetString("String1595", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1596() As String
            Get
                Return ResourceManager.GetString("String1596", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1597() As String
            Get
                Return ResourceManager.GetString("String1597", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1598() As String
            Get
                Return ResourceManager.GetString("String1598", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1599() As String
            Get
                Return ResourceManager.GetString("String1599", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String16() As String
            Get
                Return ResourceManager.GetString("String16", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String160() As String
            Get
                Return ResourceManager.GetString("String160", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1600() As String
            Get
                Return ResourceManager.GetString("String1600", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1601() As String
            Get
                Return ResourceManager.GetString("String1601", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1602() As String
            Get
                Return ResourceManager.GetString("String1602", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1603() As String
            Get
                Return ResourceManager.GetString("String1603", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1604() As String
            Get
                Return ResourceManager.GetString("String1604", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1605() As String
            Get
                Return ResourceManager.GetString("String1605", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1606() As String
            Get
                Return ResourceManager.GetString("String1606", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1607() As String
            Get
                Return ResourceManager.GetString("String1607", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1608() As String
            Get
                Return ResourceManager.GetString("String1608", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1609() As String
            Get
                Return ResourceManager.GetString("String1609", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String161() As String
            Get
                Return ResourceManager.GetString("String161", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1610() As String
            Get
                Return ResourceManager.GetString("String1610", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1611() As String
            Get
                Return ResourceManager.GetString("String1611", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1612() As String
            Get
                Return ResourceManager.GetString("String1612", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1613() As String
            Get
                Return ResourceManager.GetString("String1613", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1614() As String
            Get
                Return ResourceManager.GetString("String1614", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1615() As String
            Get
                Return ResourceManager.GetString("String1615", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1616() As String
            Get
                Return ResourceManager.GetString("String1616", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1617() As String
            Get
                Return ResourceManager.GetString("String1617", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1618() As String
            Get
                Return ResourceManager.GetString("String1618", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1619() As String
            Get
                Return ResourceManager.GetString("String1619", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String162() As String
            Get
                Return ResourceManager.GetString("String162", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1620() As String
            Get
                Return ResourceManager.GetString("String1620", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1621() As String
            Get
                Return ResourceManager.GetString("String1621", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1622() As String
            Get
                Return ResourceManager.GetString("String1622", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1623() As String
            Get
                Return ResourceManager.GetString("String1623", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1624() As String
            Get
                Return ResourceManager.GetString("String1624", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1625() As String
            Get
                Return ResourceManager.GetString("String1625", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1626() As String
            Get
                Return ResourceManager.GetString("String1626", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1627() As String
            Get
                Return ResourceManager.GetString("String1627", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1628() As String
            Get
                Return ResourceManager.GetString("String1628", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1629() As String
            Get
                Return ResourceManager.GetString("String1629", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String163() As String
            Get
                Return ResourceManager.GetString("String163", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1630() As String
            Get
                Return ResourceManager.GetString("String1630", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1631() As String
            Get
                Return ResourceManager.GetString("String1631", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1632() As String
            Get
                Return ResourceManager.GetString("String1632", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1633() As String
            Get
                Return ResourceManager.GetString("String1633", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1634() As String
            Get
                Return ResourceManager.GetString("String1634", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1635() As String
            Get
                Return ResourceManager.GetString("String1635", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1636() As String
            Get
                Return ResourceManager.GetString("String1636", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1637() As String
            Get
                Return ResourceManager.GetString("String1637", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1638() As String
            Get
                Return ResourceManager.GetString("String1638", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1639() As String
            Get
                Return ResourceManager.GetString("String1639", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String164() As String
            Get
                Return ResourceManager.GetString("String164", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1640() As String
            Get
                Return ResourceManager.GetString("String1640", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1641() As String
            Get
                Return ResourceManager.GetString("String1641", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1642() As String
            Get
                Return ResourceManager.GetString("String1642", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1643() As String
            Get
                Return ResourceManager.GetString("String1643", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1644() As String
            Get
                Return ResourceManager.GetString("String1644", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1645() As String
            Get
                Return ResourceManager.GetString("String1645", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1646() As String
            Get
                Return ResourceManager.GetString("String1646", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1647() As String
            Get
                Return ResourceManager.GetString("String1647", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1648() As String
            Get
                Return ResourceManager.GetString("String1648", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1649() As String
            Get
                Return ResourceManager.GetString("String1649", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String165() As String
            Get
                Return ResourceManager.GetString("String165", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1650() As String
            Get
                Return ResourceManager.GetString("String1650", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1651() As String
            Get
                Return ResourceManager.GetString("String1651", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1652() As String
            Get
                Return ResourceManager.GetString("String1652", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1653() As String
            Get
                Return ResourceManager.GetString("String1653", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1654() As String
            Get
                Return ResourceManager.GetString("String1654", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1655() As String
            Get
                Return ResourceManager.GetString("String1655", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1656() As String
            Get
                Return ResourceManager.GetString("String1656", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1657() As String
            Get
                Return ResourceManager.GetString("String1657", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1658() As String
            Get
                Return ResourceManager.GetString("String1658", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1659() As String
            Get
                Return ResourceManager.GetString("String1659", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String166() As String
            Get
                Return ResourceManager.GetString("String166", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1660() As String
            Get
                Return ResourceManager.GetString("String1660", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1661() As String
            Get
                Return ResourceManager.GetString("String1661", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1662() As String
            Get
                Return ResourceManager.GetString("String1662", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1663() As String
            Get
                Return ResourceManager.GetString("String1663", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1664() As String
            Get
                Return ResourceManager.GetString("String1664", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1665() As String
            Get
                Return ResourceManager.GetString("String1665", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1666() As String
            Get
                Return ResourceManager.GetString("String1666", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1667() As String
            Get
                Return ResourceManager.GetString("String1667", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1668() As String
            Get
                Return ResourceManager.GetString("String1668", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1669() As String
            Get
                Return ResourceManager.GetString("String1669", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String167() As String
            Get
                Return ResourceManager.GetString("String167", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1670() As String
            Get
                Return ResourceManager.GetString("String1670", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1671() As String
            Get
                Return ResourceManager.GetString("String1671", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1672() As String
            Get
                Return ResourceManager.GetString("String1672", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1673() As String
            Get
                Return ResourceManager.GetString("String1673", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1674() As String
            Get
                Return ResourceManager.GetString("String1674", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1675() As String
            Get
                Return ResourceManager.GetString("String1675", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1676() As String
            Get
                Return ResourceManager.GetString("String1676", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1677() As String
            Get
                Return ResourceManager.GetString("String1677", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1678() As String
            Get
                Return ResourceManager.GetString("String1678", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1679() As String
            Get
                Return ResourceManager.GetString("String1679", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String168() As String
            Get
                Return ResourceManager.GetString("String168", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1680() As String
            Get
                Return ResourceManager.GetString("String1680", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1681() As String
            Get
                Return ResourceManager.GetString("String1681", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1682() As String
            Get
                Return ResourceManager.GetString("String1682", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1683() As String
            Get
                Return ResourceManager.GetString("String1683", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1684() As String
            Get
                Return ResourceManager.GetString("String1684", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1685() As String
            Get
                Return ResourceManager.GetString("String1685", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1686() As String
            Get
                Return ResourceManager.GetString("String1686", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1687() As String
            Get
                Return ResourceManager.GetString("String1687", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1688() As String
            Get
                Return ResourceManager.GetString("String1688", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1689() As String
            Get
                Return ResourceManager.GetString("String1689", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String169() As String
            Get
                Return ResourceManager.GetString("String169", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1690() As String
            Get
                Return ResourceManager.GetString("String1690", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1691() As String
            Get
                Return ResourceManager.GetString("String1691", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1692() As String
            Get
                Return ResourceManager.GetString("String1692", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1693() As String
            Get
                Return ResourceManager.GetString("String1693", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1694() As String
            Get
                Return ResourceManager.GetString("String1694", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1695() As String
            Get
                Return ResourceManager.GetString("String1695", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1696() As String
            Get
                Return ResourceManager.GetString("String1696", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1697() As String
            Get
                Return ResourceManager.GetString("String1697", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1698() As String
            Get
                Return ResourceManager.GetString("String1698", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1699() As String
            Get
                Return ResourceManager.GetString("String1699", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String17() As String
            Get
                Return ResourceManager.GetString("String17", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String170() As String
            Get
                Return ResourceManager.GetString("String170", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1700() As String
            Get
                Return ResourceManager.GetString("String1700", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1701() As String
            Get
                Return ResourceManager.GetString("String1701", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1702() As String
            Get
                Return ResourceManager.GetString("String1702", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1703() As String
            Get
                Return ResourceManager.GetString("String1703", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1704() As String
            Get
                Return ResourceManager.GetString("String1704", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1705() As String
            Get
                Return ResourceManager.GetString("String1705", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1706() As String
            Get
                Return ResourceManager.GetString("String1706", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1707() As String
            Get
                Return ResourceManager.GetString("String1707", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1708() As String
            Get
                Return ResourceManager.GetString("String1708", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1709() As String
            Get
                Return ResourceManager.GetString("String1709", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String171() As String
            Get
                Return ResourceManager.GetString("String171", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1710() As String
            Get
                Return ResourceManager.GetString("String1710", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1711() As String
            Get
                Return ResourceManager.GetString("String1711", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1712() As String
            Get
                Return ResourceManager.GetString("String1712", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1713() As String
            Get
                Return ResourceManager.GetString("String1713", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1714() As String
            Get
                Return ResourceManager.GetString("String1714", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1715() As String
            Get
                Return ResourceManager.GetString("String1715", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1716() As String
            Get
                Return ResourceManager.GetString("String1716", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1717() As String
            Get
                Return ResourceManager.GetString("String1717", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1718() As String
            Get
                Return ResourceManager.GetString("String1718", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1719() As String
            Get
                Return ResourceManager.GetString("String1719", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String172() As String
            Get
                Return ResourceManager.GetString("String172", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1720() As String
            Get
                Return ResourceManager.GetString("String1720", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1721() As String
            Get
                Return ResourceManager.GetString("String1721", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1722() As String
            Get
                Return ResourceManager.GetString("String1722", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1723() As String
            Get
                Return ResourceManager.GetString("String1723", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1724() As String
            Get
                Return ResourceManager.GetString("String1724", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1725() As String
            Get
                Return ResourceManager.GetString("String1725", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1726() As String
            Get
                Return ResourceManager.GetString("String1726", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1727() As String
            Get
                Return ResourceManager.GetString("String1727", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1728() As String
            Get
                Return ResourceManager.GetString("String1728", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1729() As String
            Get
                Return ResourceManager.GetString("String1729", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String173() As String
            Get
                Return ResourceManager.GetString("String173", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1730() As String
            Get
                Return ResourceManager.GetString("String1730", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1731() As String
            Get
                Return ResourceManager.GetString("String1731", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1732() As String
            Get
                Return ResourceManager.GetString("String1732", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1733() As String
            Get
                Return ResourceManager.GetString("String1733", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1734() As String
            Get
                Return ResourceManager.GetString("String1734", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1735() As String
            Get
                Return ResourceManager.GetString("String1735", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1736() As String
            Get
                Return ResourceManager.GetString("String1736", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1737() As String
            Get
                Return ResourceManager.GetString("String1737", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1738() As String
            Get
                Return ResourceManager.GetString("String1738", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1739() As String
            Get
                Return ResourceManager.GetString("String1739", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String174() As String
            Get
                Return ResourceManager.GetString("String174", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1740() As String
            Get
                Return ResourceManager.GetString("String1740", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1741() As String
            Get
                Return ResourceManager.GetString("String1741", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1742() As String
            Get
                Return ResourceManager.GetString("String1742", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1743() As String
            Get
                Return ResourceManager.GetString("String1743", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1744() As String
            Get
                Return ResourceManager.GetString("String1744", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1745() As String
            Get
                Return ResourceManager.GetString("String1745", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1746() As String
            Get
                Return ResourceManager.GetString("String1746", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1747() As String
            Get
                Return ResourceManager.GetString("String1747", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1748() As String
            Get
                Return ResourceManager.GetString("String1748", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1749() As String
            Get
                Return ResourceManager.GetString("String1749", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String175() As String
            Get
                Return ResourceManager.GetString("String175", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1750() As String
            Get
                Return ResourceManager.GetString("String1750", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1751() As String
            Get
                Return ResourceManager.GetString("String1751", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1752() As String
            Get
                Return ResourceManager.GetString("String1752", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1753() As String
            Get
                Return ResourceManager.GetString("String1753", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1754() As String
            Get
                Return ResourceManager.GetString("String1754", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1755() As String
            Get
                Return ResourceManager.GetString("String1755", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1756() As String
            Get
                Return ResourceManager.GetString("String1756", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1757() As String
            Get
                Return ResourceManager.GetString("String1757", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1758() As String
            Get
                Return ResourceManager.GetString("String1758", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1759() As String
            Get
                Return ResourceManager.GetString("String1759", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String176() As String
            Get
                Return ResourceManager.GetString("String176", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1760() As String
            Get
                Return ResourceManager.GetString("String1760", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1761() As String
            Get
                Return ResourceManager.GetString("String1761", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1762() As String
            Get
                Return ResourceManager.GetString("String1762", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1763() As String
            Get
                Return ResourceManager.GetString("String1763", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1764() As String
            Get
                Return ResourceManager.GetString("String1764", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1765() As String
            Get
                Return ResourceManager.GetString("String1765", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1766() As String
            Get
                Return ResourceManager.GetString("String1766", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1767() As String
            Get
                Return ResourceManager.GetString("String1767", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1768() As String
            Get
                Return ResourceManager.GetString("String1768", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1769() As String
            Get
                Return ResourceManager.GetString("String1769", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String177() As String
            Get
                Return ResourceManager.GetString("String177", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1770() As String
            Get
                Return ResourceManager.GetString("String1770", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1771() As String
            Get
                Return ResourceManager.GetString("String1771", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1772() As String
            Get
                Return ResourceManager.GetString("String1772", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1773() As String
            Get
                Return ResourceManager.GetString("String1773", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1774() As String
            Get
                Return ResourceManager.GetString("String1774", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1775() As String
            Get
                Return ResourceManager.GetString("String1775", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1776() As String
            Get
                Return ResourceManager.GetString("String1776", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1777() As String
            Get
                Return ResourceManager.GetString("String1777", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1778() As String
            Get
                Return ResourceManager.GetString("String1778", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1779() As String
            Get
                Return ResourceManager.GetString("String1779", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String178() As String
            Get
                Return ResourceManager.GetString("String178", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1780() As String
            Get
                Return ResourceManager.GetString("String1780", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1781() As String
            Get
                Return ResourceManager.GetString("String1781", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1782() As String
            Get
                Return ResourceManager.GetString("String1782", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1783() As String
            Get
                Return ResourceManager.GetString("String1783", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1784() As String
            Get
                Return ResourceManager.GetString("String1784", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1785() As String
            Get
                Return ResourceManager.GetString("String1785", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1786() As String
            Get
                Return ResourceManager.GetString("String1786", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1787() As String
            Get
                Return ResourceManager.GetString("String1787", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property String1788() As String
            Get
                Return ResourceManager.GetString("String1788", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
