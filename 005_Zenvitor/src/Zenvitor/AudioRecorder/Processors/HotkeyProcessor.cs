/*
 * Registers system-wide keyboard shortcuts for one window and dispatches them to handlers.
 * RegisterHotkeys parses each HotkeyInfo key text, such as "Ctrl + Alt + R", into modifier flags
 * and a Keys value. It registers the key with User32 under the next id from a counter and stores
 * the handler in keyHandlers under that id. The window must pass its messages to HandleMessages,
 * which finds the id carried by a hotkey message and calls the matching handler. UnRegisterHotkeys
 * releases every stored id for the same window and clears the table.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Zenvitor.WinAPI;

namespace Zenvitor.AudioRecorder.Processors
{
    public class HotkeyInfo
    {
        /// <summary>
        /// Set by RegisterHotkeys to report whether this key was registered. It is left unchanged
        /// for keys that are skipped or that throw.
        /// </summary>
        public bool registeredOK = false;

        public string Name
        {
            get;
            set;
        }

        public string ShowingText
        {
            get;
            set;
        }

        public string Key
        {
            get;
            set;
        }

        public HotKeyHandler Handler
        {
            get;
            set;
        }

        public HotkeyInfo(string name, string showingText, string key, HotKeyHandler handler)
        {
            Name = name;
            ShowingText = showingText;
            Key = key;
            Handler = handler;
        }
    }

    public class HotkeyProcessor
    {
        /// <summary>
        /// These values are passed to the system registration call and OR-ed together, so
        /// Ctrl+Shift gives 0x6.
        /// </summary>
        private enum Modifiers
        {
            MOD_ALT = 0x1,
            MOD_CONTROL = 0x2,
            MOD_SHIFT = 0x4,
            MOD_WIN = 0x8
        }

        private HotkeyProcessor() { }

        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(HotkeyProcessor));

        /// <summary>
        /// The window that owns the registrations. RegisterHotkeys sets it and UnRegisterHotkeys
        /// resets it, and unregistration must use the same handle that registration used.
        /// </summary>
        private static IntPtr hotkeyHwnd = IntPtr.Zero;
        /// <summary>
        /// The next registration id. It only grows, including across calls to UnRegisterHotkeys, so
        /// ids are never reused within the process.
        /// </summary>
        private static int hotKeyCounter = 1;
        /// <summary>
        /// Key texts that failed in the latest RegisterHotkeys call. The list is cleared at the
        /// start of each call.
        /// </summary>
        private static List<string> failedKeys = new List<string>();
        private static Dictionary<int, HotKeyHandler> keyHandlers = new Dictionary<int, HotKeyHandler>();

        private static bool HasFailedKeys
        {
            get { return failedKeys.Count > 0; }
        }

        /// <summary>
        /// When has failed keys, get keys string
        /// </summary>
        /// <returns></returns>
        public static string GetFailedKeyNames()
        {
            string retStr = "";
            // Each failed key goes on its own line, wrapped in quote marks with a space inside
            // each. An empty string means nothing failed.
            for (int i = 0; i < failedKeys.Count; i++)
            {
                retStr += "\" ";
                retStr += failedKeys[i];
                retStr += " \" \n";
            }

            return retStr;
        }

        /// <summary>
        /// Regis hotkey
        /// </summary>
        /// <param name="hwnd"></param>
        /// <param name="hotkeyInfoList"></param>
        /// <returns></returns>
        public static bool RegisterHotkeys(IntPtr hwnd, List<HotkeyInfo> hotkeyInfoList)
        {
            // Stores the window so that RegisterHotKey and UnRegisterHotkeys use the same handle.
            hotkeyHwnd = hwnd;
            failedKeys.Clear();
            bool allOk = true;
            foreach (HotkeyInfo hotkeyInfo in hotkeyInfoList)
            {
                // A blank key or "None" means the action has no hotkey. It is skipped and does not
                // count as a failure.
                if (string.IsNullOrEmpty(hotkeyInfo.Key) || hotkeyInfo.Key == "None")
                {
                    continue;
                }
                try
                {
                    if (!RegisterHotKey(GetHotkeyModifiersFromString(hotkeyInfo.Key), GetHotkeyFromString(hotkeyInfo.Key), hotkeyInfo.Handler))
                    {
                        failedKeys.Add(hotkeyInfo.Key);
                        allOk = false;
                        hotkeyInfo.registeredOK = false;
                    }
                    else
                    {
                        hotkeyInfo.registeredOK = true;
                    }
                }
                catch (Exception ex)
                {
                    // An exception while parsing or registering is logged, and the loop moves on
                    // to the next key.
                    log.ErrorFormat("Failed while regis hotkey, {0}, {1}.", hotkeyInfo.Key, ex.Message);
                }
            }
            return allOk;
        }

        /// <summary>
        /// Unregister all hotkeys, called when exit
        /// </summary>
        public static void UnRegisterHotkeys()
        {
            try
            {
                // Unregisters by the ids stored in keyHandlers, which holds only the keys that
                // registered successfully.
                foreach (KeyValuePair<int, HotKeyHandler> keyHandler in keyHandlers)
                {
                    User32.UnregisterHotKey(hotkeyHwnd, keyHandler.Key);
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Failed while unregister hotkey, " + ex.Message);
            }

            keyHandlers.Clear();
            hotkeyHwnd = IntPtr.Zero;
        }

        /// <summary>
        /// Get hotkey modifiers from string
        /// </summary>
        /// <param name="modifiersString"></param>
        /// <returns></returns>
        public static Keys GetHotkeyModifiersFromString(string modifiersString)
        {
            // Matches modifier words anywhere in the text, ignoring case, and ORs them together.
            // "win" maps to Keys.LWin.
            Keys retKeys = Keys.None;
            if (!string.IsNullOrEmpty(modifiersString))
            {
                if (modifiersString.ToLower().Contains("alt"))
                {
                    retKeys |= Keys.Alt;
                }
                if (modifiersString.ToLower().Contains("ctrl"))
                {
                    retKeys |= Keys.Control;
                }
                if (modifiersString.ToLower().Contains("shift"))
                {
                    retKeys |= Keys.Shift;
                }
                if (modifiersString.ToLower().Contains("win"))
                {
                    retKeys |= Keys.LWin;
                }
            }

            return retKeys;
        }

        /// <summary>
        /// Get hotkey from string
        /// </summary>
        /// <param name="hotkey"></param>
        /// <returns></returns>
        public static Keys GetHotkeyFromString(string hotkey)
        {
            Keys retKeys = Keys.None;

            if (!string.IsNullOrEmpty(hotkey))
            {
                // Everything up to and including the last '+' is dropped and the rest trimmed, so
                // "Ctrl + Shift + F5" gives "F5". Enum.Parse is case-sensitive here. An unknown
                // name is logged and yields Keys.None, which RegisterHotKey then rejects.
                if (hotkey.LastIndexOf('+') > 0)
                {
                    hotkey = hotkey.Remove(0, hotkey.LastIndexOf('+') + 1).Trim();
                }

                try
                {
                    retKeys = (Keys)Enum.Parse(typeof(Keys), hotkey);
                }
                catch (Exception ex)
                {
                    log.ErrorFormat("Failed to parse hotkey, {0}, {1}.", hotkey, ex.Message);
                }
            }

            return retKeys;
        }

        public static bool HandleMessages(ref Message m)
        {
            if (m.Msg == (int)0x0312)
            { // WM_HOTKEY
                // check if we have a key registered

                lock (keyHandlers)
                {
                    // WParam carries the id given at registration, which is the key into
                    // keyHandlers.
                    int id = (int)m.WParam;
                    if (keyHandlers.ContainsKey(id))
                    {
                        if (keyHandlers[id] != null)
                            keyHandlers[id]();
                    }
                }

                // Any hotkey message counts as handled, even when no handler matches its id.
                return true;
            }

            return false;
        }


        private static bool RegisterHotKey(Keys modifierKeyCode, Keys virtualKeyCode, HotKeyHandler handler)
        {
            // Keys.None means the key text could not be parsed. It is reported as a failure
            // without calling the system.
            if (virtualKeyCode == Keys.None)
            {
                return false;
            }

            uint modifiers = 0;

            // Alt, Control and Shift are separate bits in Keys, so each is tested with a mask and
            // mapped to its system flag.
            if ((modifierKeyCode & Keys.Alt) > 0)
            {
                modifiers |= (uint)Modifiers.MOD_ALT;
            }
            if ((modifierKeyCode & Keys.Control) > 0)
            {
                modifiers |= (uint)Modifiers.MOD_CONTROL;
            }
            if ((modifierKeyCode & Keys.Shift) > 0)
            {
                modifiers |= (uint)Modifiers.MOD_SHIFT;
            }
            if ((modifierKeyCode & Keys.KeyCode) == Keys.LWin || (modifierKeyCode & Keys.KeyCode) == Keys.RWin)
            {
                modifiers |= (uint)Modifiers.MOD_WIN;
            }

            // The current counter value is the registration id. It advances only after success, so
            // a failed key does not use up an id.
            if (!User32.RegisterHotKey(hotkeyHwnd, hotKeyCounter, modifiers, (uint)virtualKeyCode))
            {
                log.WarnFormat("Couldn't register hotkey modifier {0} virtualKeyCode {1}", modifierKeyCode, virtualKeyCode);
                return false;
            }

            log.DebugFormat("Hotkey registered, window {0}, modifiers {1}, key {2}.", hotkeyHwnd.ToString(), modifiers.ToString(), virtualKeyCode.ToString());
            // The handler is stored under the same id that the hotkey message will carry in
            // WParam.
            keyHandlers.Add(hotKeyCounter, handler);
            hotKeyCounter++;

            return true;
        }
    }
}
