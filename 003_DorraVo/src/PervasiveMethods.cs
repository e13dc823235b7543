namespace DorraVo
{
    // The operation codes of the handlers' switches, as the till sends them (clsOpernand) and as
    // Btrieve numbers them (BtLib.Operation): 2 insert, 3 update, 4 delete, 5 get equal, 6 next,
    // 7 previous, 8 ascending, 9 greater or equal, 10 descending, 40 the unsorted range read.

    /// <summary>clsKaKePVSW. PsqlDelete, PsqlModify and GetFirsts do nothing there; the till
    /// sends no code for them.</summary>
    enum ePervasiveMethods
    {
        PsqlInsert = 2,
        PsqlDelete = 32,
        PsqlModify = 33
    }

    enum PervasiveMethods
    {
        ModifyGlobal = 3,
        Delete = 4,
        GetEqual = 5,
        GetNext = 6,
        GetPrevious = 7,
        GetGreater = 9,
        GetFirst = 40,
        GetFirsts = 41
    }

    /// <summary>clsKaLiPVSW. Like (23) makes a range's lower bound exclusive.</summary>
    enum operator1
    {
        Insert = 2,
        Update = 3,
        Delete = 4,
        GetKey = 5,
        Next = 6,
        Prev = 7,
        GetFirst = 8,
        LikeFirst = 9,
        GetLast = 10,
        Like = 23
    }

    /// <summary>clsKaLiPVSW's error codes: 9 no (more) rows, 4 before the first row.</summary>
    enum retErrorcode
    {
        Bof = 4,
        RowNotFound = 9
    }

    /// <summary>clsKaLockPVSW; insert, update and get equal are also cast to BtLib.Operation.</summary>
    enum RECORD_OPERAND
    {
        OP_INSERT = 2,
        OP_UPDATE = 3,
        OP_DELETE = 4,
        OP_GETGL = 5,
        OP_GETNEXT = 6,
        OP_GETPREV = 7,
        OP_GETGR = 8,
        OP_GETGRGL = 9,
        OP_GETGRDESC = 10
    }
}
