namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    /// <summary>
    /// The kind of day rule a zone transition uses, as shown in the examples beside each value.
    /// </summary>
    internal enum TypeOfDay
    {
        DayOfMonth,                 //Read as: Month Day  e.g. Sept 20th
        DayOfWeekGTE,               //Read as: Month Day Of Week GTE Day e.g. Last Saturday of Sept...September >= 24
        DayWeekLTE                  //Read as: Month Day Of Week LTE Day e.g. First Sunday of Nov... November <= 4
    }

    internal enum TypeOfTime
    {
        LocalWallTime,
        LocalStandardTime,
        UniversalTime               //GMT
    }

    /// <summary>
    /// Restricts a rule to certain years. None means the rule applies every year.
    /// </summary>
    internal enum TypeOfYear
    {
        None,
        EvenYear,
        OddYear,
        NonElectionYear,
        NonUsPresidentElectionYear,
        UsPresidentElectionYear
    }
}
