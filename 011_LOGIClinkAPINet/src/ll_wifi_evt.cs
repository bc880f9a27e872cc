namespace LOGIClinkAPINet
{
    public enum ll_wifi_evt : byte
    {
        /// <summary>
        /// Implicit numbering starts at 0 with bootUp; reordering changes event codes.
        /// </summary>
        ll_wifi_bootUp, //!< Wifi module is ready to use
        ll_wifi_connected, //!< Wifi is connected to access point
        ll_wifi_disconnected, //!< Wifi is disconnected from access point
        ll_wifi_mqtt_connected,     //!< Wifi is connected to MQTT server
        ll_wifi_mqtt_disconnected   //!< Wifi is disconnected from MQTT server
    };
}
