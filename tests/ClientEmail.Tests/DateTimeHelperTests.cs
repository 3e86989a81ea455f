using System;
using System.Globalization;
using ClientEmail;
using Xunit;

public class DateTimeHelperTests
{
    [Fact]
    public void KeepsAGivenOffsetAndAttachesTheLocalOneOtherwise()
    {
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
        DateTimeOffset withOffset = DateTimeHelper.ParseDateOffset("2024-03-05T10:00:00+02:00");
        Assert.Equal(TimeSpan.FromHours(2), withOffset.Offset);
        Assert.Equal(new DateTime(2024, 3, 5, 8, 0, 0, DateTimeKind.Utc), DateTimeHelper.ParseDateUtc("2024-03-05T10:00:00+02:00"));

        DateTimeOffset local = DateTimeHelper.ParseDateOffset("03/05/2024 10:00:00");
        Assert.Equal(new DateTime(2024, 3, 5, 10, 0, 0), local.DateTime);
        Assert.Equal(TimeZoneInfo.Local.GetUtcOffset(local.DateTime), local.Offset);

        Assert.Throws<ArgumentNullException>(() => DateTimeHelper.ParseDateOffset(" "));
        Assert.Throws<FormatException>(() => DateTimeHelper.ParseDateOffset("not a date"));
    }
}
