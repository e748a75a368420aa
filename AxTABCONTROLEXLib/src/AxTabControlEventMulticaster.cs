/*
 * Implements the tab control's COM event interface by wrapping each callback's arguments in an
 * event object and passing it, with the owning AxTabControl as sender, to that control's matching
 * Raise method. For context-menu and tab-changing callbacks, the parent's return value goes back
 * to the caller.
 */
namespace AxTABCONTROLEXLib {
    
    public class AxTabControlEventMulticaster : TABCONTROLEXLib._ITabControlEvents {
        
        /// <summary>
        /// Set only by the constructor; every callback forwards to this control.
        /// </summary>
        private AxTabControl parent;
        
        public AxTabControlEventMulticaster(AxTabControl parent) {
            this.parent = parent;
        }
        
        public virtual bool OnTabContextMenu(int nIndex, int x, int y) {
            _ITabControlEvents_OnTabContextMenuEvent e = new _ITabControlEvents_OnTabContextMenuEvent(nIndex, x, y);
            // The parent's boolean result is returned to the event source unchanged.
            bool p1 = this.parent.RaiseOnOnTabContextMenu(this.parent, e);
            return p1;
        }
        
        public virtual int OnTabChanging(int nIndex, string sKey) {
            _ITabControlEvents_OnTabChangingEvent e = new _ITabControlEvents_OnTabChangingEvent(nIndex, sKey);
            // The parent's integer result is passed back unchanged.
            int p1 = this.parent.RaiseOnOnTabChanging(this.parent, e);
            return p1;
        }
        
        public virtual void OnTabClose(int nIndex, string sKey) {
            _ITabControlEvents_OnTabCloseEvent e = new _ITabControlEvents_OnTabCloseEvent(nIndex, sKey);
            this.parent.RaiseOnOnTabClose(this.parent, e);
        }
        
        public virtual void OnTabChanged(int nIndex, string sKey, string sName) {
            _ITabControlEvents_OnTabChangedEvent e = new _ITabControlEvents_OnTabChangedEvent(nIndex, sKey, sName);
            this.parent.RaiseOnOnTabChanged(this.parent, e);
        }
    }
}
