#!/bin/sh
# Installs the built Sage50API.exe where QUAVIRA.Common's SageHelper starts it under Mono, and so that
# SageHelper finds it running. SageHelper starts "C:\Program Files (x86)\Cloud Street\Sage 50 API\Sage50API.exe"
# and looks for a process named "Sage50API". Mono looks that Windows name up as one file name in the
# folders of PATH, then runs that file with its backslashes turned into slashes; so both names are made
# in a folder on PATH. What runs is a copy of the Mono runtime named Sage50API, so the process bears that name.
# Sage50APIHelper refuses a 64-bit process: with --32 the bridge runs in Debian's i386 Mono runtime,
# unpacked privately under <PATH folder>/.mono32 (it needs apt-get's i386 package lists, fetched there).
# Usage: install.sh <build output folder of Sage50API> [PATH folder, default /usr/local/bin] [--32]
set -e
out=$(cd "$1" && pwd); bin=${2:-/usr/local/bin}; arch=$3
dir="$bin/C:/Program Files (x86)/Cloud Street/Sage 50 API"
mkdir -p "$dir/bin"
cp "$out"/*.exe "$out"/*.dll "$out"/*.config "$dir/bin/"
if [ "$arch" = "--32" ]; then
  m32="$bin/.mono32"; root="$m32/root"
  if [ ! -x "$root/usr/bin/mono-sgen" ]; then
    mkdir -p "$m32/state/lists/partial" "$m32/cache/archives/partial" "$m32/etc" "$root"
    cp /etc/apt/sources.list.d/debian.sources "$m32/etc/"
    printf 'APT::Architecture "i386";\nAPT::Architectures { "i386"; };\nDir::State "%s/state";\nDir::State::status "/dev/null";\nDir::Cache "%s/cache";\nDir::Etc::sourcelist "/dev/null";\nDir::Etc::sourceparts "%s/etc";\n' "$m32" "$m32" "$m32" > "$m32/apt.conf"
    APT_CONFIG="$m32/apt.conf" apt-get update -q
    (cd "$m32/cache" && APT_CONFIG="$m32/apt.conf" apt-get download -q mono-runtime-sgen mono-runtime-common libc6 libgcc-s1 zlib1g \
      libgssapi-krb5-2 libkrb5-3 libk5crypto3 libkrb5support0 libcom-err2 libkeyutils1 libssl3 && for d in *.deb; do dpkg -x "$d" "$root"; done)
  fi
  sed "s|\$mono_libdir|$root/usr/lib|g" /etc/mono/config > "$m32/config"
  cp -L "$root/lib/ld-linux.so.2" "$dir/bin/Sage50API"
  run="\"$dir/bin/Sage50API\" --library-path \"$root/lib/i386-linux-gnu:$root/usr/lib/i386-linux-gnu:$root/usr/lib\" \"$root/usr/bin/mono-sgen\" --config \"$m32/config\""
else
  cp /usr/bin/mono-sgen "$dir/bin/Sage50API"
  run="\"$dir/bin/Sage50API\""
fi
printf '#!/bin/sh\nexport MONO_IOMAP=all\nexec %s "%s/bin/Sage50API.exe" "$@"\n' "$run" "$dir" > "$dir/Sage50API.exe"
chmod +x "$dir/Sage50API.exe"
ln -sfn "$dir/Sage50API.exe" "$bin/C:\\Program Files (x86)\\Cloud Street\\Sage 50 API\\Sage50API.exe"
