/// <summary>
/// Возможные типы направлений вызова. 
/// Расширенный вариант (поле записи в зависимости от длины различается).
/// </summary>
internal enum ParserAgatDirEx
{
    /// <summary>
    /// Не удалось распознать направление.
    /// </summary>
    Undefined = 0,
    /// <summary>
    /// Входящий внутренний.
    /// </summary>
    IncomingInternal,
    /// <summary>
    /// Исходящий внутренний.
    /// </summary>
    OutgoingInternal,
    /// <summary>
    /// Входящий местный
    /// </summary>
    IncomingLocal,
    /// <summary>
    /// Исходящий местный
    /// </summary>
    OutgoingLocal,
    /// <summary>
    /// Входящий междугородный
    /// </summary>
    IncomingIntercity,
    /// <summary>
    /// Исходящий междугородный
    /// </summary>
    OutgoingIntercity,
    /// <summary>
    /// Транзитное соединение между каналами
    /// </summary>
    PassthroughConnectionBetweenTheChannels,
    /// <summary>
    /// Входящий ЛВС
    /// </summary>
    IncomingLAN,
    /// <summary>
    /// Исходящий ЛВС
    /// </summary>
    OutgoingLAN,
    /// <summary>
    /// Транзитное соединение ЛВС - Исходящий Местный
    /// </summary>
    PassthroughConnectionLANOutgoingLocal,
    /// <summary>
    /// Транзитное соединение ЛВС - Исходящий Междугородный
    /// </summary>
    PassthroughConnectionLANOutgoingIntercity,
    /// <summary>
    /// Входящий WAN
    /// </summary>
    IncomingWAN,
    /// <summary>
    /// Исходящий WAN
    /// </summary>
    OutgoingWAN,
    /// <summary>
    /// Транзитное соединение WAN - Исходящий Местный
    /// </summary>
    PassthroughConnectionWANOutgoingLocal,
    /// <summary>
    /// Транзитное соединение WAN - Исходящий Междугородный
    /// </summary>
    PassthroughConnectionWANOutgoingIntercity,
    /// <summary>
    /// Транзитное соединение NET
    /// </summary>
    PassthroughConnectionNET,
    /// <summary>
    /// Входящий внутренний (с использованием служебных услуг)
    /// </summary>
    IncomingInternalService,
    /// <summary>
    /// Исходящий внутренний (с использованием служебных услуг)
    /// </summary>
    OutgoingInternalService,
    /// <summary>
    /// Входящий местный (с использованием служебных услуг)
    /// </summary>
    IncomingLocalService,
    /// <summary>
    /// Входящий междугородный (с использованием служебных услуг)
    /// </summary>
    IncomingIntercityService,
    /// <summary>
    /// Входящий ЛВС (с использованием служебных услуг)
    /// </summary>
    IncomingLANService,
    /// <summary>
    /// Входящий WAN (с использованием служебных услуг)
    /// </summary>
    IncomingWANService,
    /// <summary>
    /// Соединение служебное - служебное
    /// </summary>
    ServiceService,
}
