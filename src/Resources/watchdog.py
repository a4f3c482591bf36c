# Placeholder for the GME-700 watchdog: the real watchdog.py is the device's and is not rebuilt
# here. The update only uploads it and makes it start with the device.
