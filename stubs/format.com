#!/bin/sh
# Stand-in for Windows' format command, for "format.com X: /FS:FAT32 /V:LABEL /Q /Y". The drive is
# the disk image $DRIVE_IMAGES/X.img, formatted with mkfs.fat; it fails when there is no image.
letter=${1%:}
shift
fat=32
label=NO_NAME
for arg in "$@"; do
    case "$arg" in
        /FS:FAT*|/fs:fat*) fat=${arg#???????} ;;
        /V:*|/v:*) label=${arg#???} ;;
    esac
done
PATH="$PATH:/usr/sbin:/sbin"
image="$DRIVE_IMAGES/$letter.img"
[ -f "$image" ] || { echo "format: no drive $letter:" >&2; exit 4; }
exec mkfs.fat -F "${fat:-32}" -n "$label" "$image"
