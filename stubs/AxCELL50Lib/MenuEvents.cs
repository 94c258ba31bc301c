// Stand-in for the Cell report ActiveX (AxCELL50Lib.AxCell): the pop-up menu events. On a right click the
// control raises MenuStart with the area clicked, the handler adds items with AddPopMenu, and the item
// chosen comes back through MenuCommand.
namespace AxCELL50Lib
{
    public delegate void _DCell2000Events_MenuStartEventHandler(object sender, _DCell2000Events_MenuStartEvent e);

    public delegate void _DCell2000Events_MenuCommandEventHandler(object sender, _DCell2000Events_MenuCommandEvent e);

    public class _DCell2000Events_MenuStartEvent
    {
        /// <summary>Area clicked: 1 cells, 2 row headers, 3 column headers, 5 sheet tabs, 6 the sheet arrows left of the tabs.</summary>
        public int section;

        public _DCell2000Events_MenuStartEvent(int section) { this.section = section; }
    }

    public class _DCell2000Events_MenuCommandEvent
    {
        /// <summary>The id given to AddPopMenu.</summary>
        public int itemid;

        public _DCell2000Events_MenuCommandEvent(int itemid) { this.itemid = itemid; }
    }
}
