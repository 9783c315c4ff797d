// Namespaces that files name in using lines and that hold nothing the files call yet.
namespace Dalriza.Common {}
namespace Dalriza.Model {}
namespace Dalriza.Tracing {}
namespace Dalriza.InfragisticsActipro {}
namespace Dalriza.SMF {}
namespace Dalriza.Visio {}
namespace Dalriza.Diagram {}
namespace Dalriza.WinForm {}
namespace Dalriza.SDB.Use {}
namespace Dalriza.SDB.Structure {}
namespace Dalriza.SDB.Widgets {}
namespace Dalriza.SDB.Task {}
namespace Dalriza.SDB.UI {}
namespace Dalriza.SDB.Types {}
namespace Dalriza.SDB.Styles {}
namespace Dalriza.SDB.Requirements {}
namespace Dalriza.SDB.Files {}
