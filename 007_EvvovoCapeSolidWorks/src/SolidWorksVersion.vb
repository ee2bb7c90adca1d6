''' <summary>
''' Lists all major releases of SOLIDWORKS with their revision numbers corresponding to the second component of the documented
''' <see cref="Version"/> of SldWorks.exe.
''' </summary>
Public Enum SolidWorksVersion
    ''' <summary>
    ''' Unknown is 0, below every release. A numeric comparison therefore treats it as older than
    ''' any version.
    ''' </summary>
    Unknown = 0

    SolidWorks95 = 44
    SolidWorks96 = 243
    SolidWorks97 = 483
    SolidWorks98 = 822

    SolidWorks98Plus = 1008

    SolidWorks2000 = 1500
    SolidWorks2001 = 1750
    SolidWorks2001Plus = 1950

    SolidWorks2003 = 2200
    SolidWorks2004 = 2500
    SolidWorks2005 = 2800
    SolidWorks2006 = 3100
    SolidWorks2007 = 3400
    SolidWorks2008 = 3800
    SolidWorks2009 = 4100
    SolidWorks2010 = 4400
    ''' <summary>
    ''' 4623 lies between 4400 and 4700, so ordered comparisons place this beta after 2010 and
    ''' before 2011.
    ''' </summary>
    SolidWorks2011Beta = 4623
    SolidWorks2011 = 4700
    SolidWorks2012 = 5000
    SolidWorks2013 = 6000
    SolidWorks2014 = 7000
    SolidWorks2015 = 8000
    SolidWorks2016 = 9000
    SolidWorks2017 = 10000
    SolidWorks2018 = 11000
    SolidWorks2019 = 12000
End Enum
