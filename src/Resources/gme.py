# Placeholder for the GME-700 firmware: the real gme.py is the device's and is not rebuilt here.
# It holds only what the update reads and writes: the id (set to the device's own after the
# update) and the firmware version that this updater brings.
GME700_id="000000"
version="v1.8.6"
