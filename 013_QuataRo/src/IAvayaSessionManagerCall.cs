/*
 * Read-only view of one Avaya Session Manager call record. Each property returns one field of the
 * record as text, except CallTime, which is a DateTime, and Duration, which is an int.
 * GetCallDirection works out the call direction from those fields. Implementations only need to
 * supply getters, so a parsed record cannot be changed through this interface.
 */
using QuataRo.Tariscope.Common;
using System;

/// <summary>
/// Интерфейс, отражающий информацию от SM.
/// Данный интерфейс определят способ отображения поля записи формата Avaya Session
/// </summary>
public interface IAvayaSessionManagerCall
{
    DateTime CallTime
    {
        get;
    }
    int Duration
    {
        get;
    }
    string ConditionCode
    {
        get;
    }
    string DialNumber
    {
        get;
    }
    string CallingNumber
    {
        get;
    }
    string TerminatingSIP
    {
        get;
    }
    string OriginatingSIP
    {
        get;
    }
    string FeatureFlag
    {
        get;
    }
    string BCC
    {
        get;
    }
    string MAUUI
    {
        get;
    }
    string ResourceFlag
    {
        get;
    }
    string Bandwidth
    {
        get;
    }
    string AvGSID
    {
        get;
    }
    string CallingPartyIP
    {
        get;
    }
    string CalledPartyIP
    {
        get;
    }
    string CallUsageVoice
    {
        get;
    }
    string CallUsageVideo
    {
        get;
    }
    string CallUsageFax
    {
        get;
    }
    string CallUsageText
    {
        get;
    }
    string CallUsageOther
    {
        get;
    }
    string Codec
    {
        get;
    }
    string CallingPartyTenantId
    {
        get;
    }
    string CalledPartyTenantId
    {
        get;
    }
    string CarriageReturn
    {
        get;
    }
    string LineFeed
    {
        get;
    }

    /// <summary>
    /// Задаёт направление звонка в зависимости от параметров записи.
    /// </summary>
    /// <returns>Направление звонка.</returns>
    CallDirection GetCallDirection();
}
