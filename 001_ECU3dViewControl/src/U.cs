/*
 * Declares internal contracts for refreshing and for a resettable cursor that steps over objects.
 */
#pragma warning disable CS1591


internal interface IRefreshable
{
    void Refresh();
}

internal interface IModelCursor
{
    bool Advance();

    object GetCurrent();

    void Reset();
}
