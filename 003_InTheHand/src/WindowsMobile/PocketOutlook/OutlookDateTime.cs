namespace InTheHand.WindowsMobile.PocketOutlook
{
using System;

public class OutlookDateTime
{
    /// <summary>
    /// Dates are only supported from 1980-01-01 00:00 to 2050-12-31 23:59, at minute precision.
    /// </summary>
    public static readonly DateTime MinValue = new DateTime(1980,1,1,0,0,0);
    public static readonly DateTime MaxValue = new DateTime(2050,12,31,23,59,0);
    /// <summary>
    /// None is default(DateTime), which lies below MinValue, so it can mark a date that has not
    /// been set.
    /// </summary>
    public static readonly DateTime None;

    private OutlookDateTime()
    {}
}

}
